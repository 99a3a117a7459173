#!/bin/sh
# Stand-in for the Edge or Chrome that prints the DANFE to PDF: Debian's chromium, run as this machine
# needs it (as root without a sandbox, off the network, with a fresh profile), with the program's own
# arguments passed on. Its messages about the missing desktop bus are dropped.
perfil=$(mktemp -d)
chromium --no-sandbox --disable-background-networking --disable-component-update --disable-sync \
  --no-first-run --user-data-dir="$perfil" "$@" 2>/dev/null
status=$?
rm -rf "$perfil"
exit $status
