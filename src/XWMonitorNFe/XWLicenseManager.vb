' Decides whether the product may run by checking a signed JSON license file in a per-user folder,
' and falls back to a seven-day trial tracked in a separate state file. Validate is the single
' entry point: with no license file it evaluates the trial; otherwise it checks the trial-state
' timestamps for a clock moved backwards, then the required fields, the product, the RSA-SHA256
' signature and the date window. Both paths share the trial-state file, whose last-seen time is
' only ever moved forward, so it works as a high-water mark across runs. To check the signature,
' the code rebuilds a canonical JSON payload from the parsed fields and verifies it against a
' public key read from app settings as XML or PEM; a small DER reader extracts the modulus and
' exponent. Each outcome is a result object built by CreateResult and stamped with both file
' paths.
Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web.Script.Serialization

Public Module XWLicenseManager
    ''' <summary>
    ''' The license's productId is compared with this value without regard to case, and the value
    ''' also names the folder that holds both files.
    ''' </summary>
    Private Const ProductId As String = "xwmonitor-nfe"
    ''' <summary>
    ''' The trial is counted from the first recorded run, so a first run at 10:00 UTC on day 0
    ''' expires at 10:00 UTC on day 7.
    ''' </summary>
    Private Const TrialDays As Integer = 7
    ''' <summary>
    ''' Slack allowed before a clock counts as moved back or a license as not yet valid: a clock 4
    ''' minutes behind last-seen passes, and one 6 minutes behind is flagged.
    ''' </summary>
    Private ReadOnly ClockRollbackTolerance As TimeSpan = TimeSpan.FromMinutes(5)

    ''' <summary>
    ''' The rollback check runs before license validation, so a backward clock reports
    ''' FraudSuspected even when the license is validly signed. Any exception raised inside,
    ''' including trial-state file IO and malformed JSON, comes back as an Invalid result with the
    ''' exception text appended and does not propagate.
    ''' </summary>
    Public Function Validate() As XWLicenseValidationResult
        Dim paths = GetPaths()
        ' The time is captured once, so every comparison and every saved last-seen value uses the
        ' same instant.
        Dim now = DateTimeOffset.UtcNow

        Try
            Dim license = LoadLicense(paths.LicenseFilePath)
            ' LoadLicense returns Nothing only when the file does not exist, so only a missing
            ' file leads into trial mode; an unreadable file ends in the Catch.
            If license Is Nothing Then Return EvaluateTrial(paths, now)

            Dim backResult = DetectClockRollback(paths, now)
            If backResult IsNot Nothing Then Return WithPaths(backResult, paths)

            Return WithPaths(ValidateLicenseFile(license, now), paths)
        Catch ex As Exception
            Return WithPaths(CreateResult(
                XWLicenseStatus.Invalid,
                XWLicenseFailureReason.InvalidLicenseFile,
                now,
                "Arquivo de licenca invalido: " & ex.Message), paths)
        End Try
    End Function

    ''' <summary>
    ''' Returns the same folder that GetPaths uses for license.json and trial-state.json.
    ''' </summary>
    Public Function GetLicenseDirectory() As String
        Return GetDefaultDirectory(ProductId)
    End Function

    ''' <summary>
    ''' On the first call the state is created with both timestamps set to now, so a fresh install
    ''' reports Trial with 7 days remaining. The rollback check comes before the expiry check, so
    ''' setting the clock back during or after the trial gives FraudSuspected and does not reopen
    ''' the trial.
    ''' </summary>
    Private Function EvaluateTrial(paths As XWLicensePaths, now As DateTimeOffset) As XWLicenseValidationResult
        Dim state = LoadTrialState(paths.TrialStateFilePath)
        If state Is Nothing Then
            state = New XWTrialState With {.FirstRunUtc = now, .LastSeenUtc = now}
            SaveTrialState(paths.TrialStateFilePath, state)
        End If

        If now + ClockRollbackTolerance < state.LastSeenUtc Then
            Return WithPaths(CreateResult(
                XWLicenseStatus.FraudSuspected,
                XWLicenseFailureReason.ClockRollbackDetected,
                now,
                "Alteracao suspeita de data detectada durante o trial.",
                state.FirstRunUtc,
                state.FirstRunUtc.AddDays(TrialDays)), paths)
        End If

        ' The state is saved only when time moves forward, so a small backward drift within
        ' tolerance leaves the stored high-water mark unchanged.
        If now > state.LastSeenUtc Then
            state.LastSeenUtc = now
            SaveTrialState(paths.TrialStateFilePath, state)
        End If

        Dim expiresAtUtc = state.FirstRunUtc.AddDays(TrialDays)
        ' The boundary counts as expired: at exactly FirstRunUtc plus 7 days the trial is over.
        If now >= expiresAtUtc Then
            Return WithPaths(CreateResult(
                XWLicenseStatus.Expired,
                XWLicenseFailureReason.TrialExpired,
                now,
                "Periodo trial expirado.",
                state.FirstRunUtc,
                expiresAtUtc), paths)
        End If

        ' An active trial carries MissingLicense as its reason, which records why trial mode was
        ' entered.
        Return WithPaths(CreateResult(
            XWLicenseStatus.Trial,
            XWLicenseFailureReason.MissingLicense,
            now,
            "Periodo trial ativo.",
            state.FirstRunUtc,
            expiresAtUtc), paths)
    End Function

    ''' <summary>
    ''' The checks run in a fixed order and the first failure decides the result. The signature is
    ''' checked before the dates, so an edited expiry date shows up as InvalidSignature rather than
    ''' as Active or Expired. GetDate returns MinValue for a date that is missing or cannot be
    ''' parsed, so the first test also catches those.
    ''' </summary>
    Private Function ValidateLicenseFile(license As XWLicenseFile, now As DateTimeOffset) As XWLicenseValidationResult
        If String.IsNullOrWhiteSpace(license.LicenseId) OrElse
           String.IsNullOrWhiteSpace(license.ProductId) OrElse
           license.ValidFromUtc = DateTimeOffset.MinValue OrElse
           license.ExpiresAtUtc = DateTimeOffset.MinValue Then
            Return CreateLicenseResult(
                XWLicenseStatus.Invalid,
                XWLicenseFailureReason.InvalidLicenseFile,
                now,
                "Arquivo de licenca incompleto.",
                license)
        End If

        If Not String.Equals(license.ProductId, ProductId, StringComparison.OrdinalIgnoreCase) Then
            Return CreateLicenseResult(
                XWLicenseStatus.Invalid,
                XWLicenseFailureReason.ProductMismatch,
                now,
                "A licenca nao pertence a este produto.",
                license)
        End If

        ' The key is read from app settings on every validation; XML (starting with "<") and PEM
        ' text are both accepted by CreateRsaFromPublicKey.
        Dim publicKey = Convert.ToString(ConfigurationManager.AppSettings("XWCoreLicensingPublicKeyPem"))
        If String.IsNullOrWhiteSpace(publicKey) Then
            Return CreateLicenseResult(
                XWLicenseStatus.Invalid,
                XWLicenseFailureReason.MissingPublicKey,
                now,
                "Chave publica de licenciamento nao configurada.",
                license)
        End If

        If Not VerifySignature(license, publicKey) Then
            Return CreateLicenseResult(
                XWLicenseStatus.Invalid,
                XWLicenseFailureReason.InvalidSignature,
                now,
                "Assinatura da licenca invalida.",
                license)
        End If

        ' The same tolerance applies here: a license valid from 12:00 is accepted from 11:55.
        If now + ClockRollbackTolerance < license.ValidFromUtc Then
            Return CreateLicenseResult(
                XWLicenseStatus.Invalid,
                XWLicenseFailureReason.NotYetValid,
                now,
                "A licenca ainda nao esta valida.",
                license)
        End If

        ' The expiry is exclusive: at ExpiresAtUtc itself the license is already expired.
        If now >= license.ExpiresAtUtc Then
            Return CreateLicenseResult(
                XWLicenseStatus.Expired,
                XWLicenseFailureReason.Expired,
                now,
                "Licenca expirada.",
                license)
        End If

        Return CreateLicenseResult(XWLicenseStatus.Active, XWLicenseFailureReason.None, now, "Licenca ativa.", license)
    End Function

    ''' <summary>
    ''' Runs only when a license file exists, yet it uses the trial-state file as its clock record
    ''' and creates it on the first licensed run. Returning Nothing means no rollback was seen and
    ''' validation should continue.
    ''' </summary>
    Private Function DetectClockRollback(paths As XWLicensePaths, now As DateTimeOffset) As XWLicenseValidationResult
        Dim state = LoadTrialState(paths.TrialStateFilePath)
        If state Is Nothing Then
            SaveTrialState(paths.TrialStateFilePath, New XWTrialState With {.FirstRunUtc = now, .LastSeenUtc = now})
            Return Nothing
        End If

        If now + ClockRollbackTolerance < state.LastSeenUtc Then
            ' No validity dates are passed, so the result has a DaysRemaining of 0 and null dates.
            Return CreateResult(
                XWLicenseStatus.FraudSuspected,
                XWLicenseFailureReason.ClockRollbackDetected,
                now,
                "Alteracao suspeita de data detectada.")
        End If

        If now > state.LastSeenUtc Then
            state.LastSeenUtc = now
            SaveTrialState(paths.TrialStateFilePath, state)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Missing keys become empty strings or MinValue dates rather than errors; malformed JSON
    ''' throws and is caught by Validate.
    ''' </summary>
    Private Function LoadLicense(path As String) As XWLicenseFile
        If Not File.Exists(path) Then Return Nothing
        Dim serializer As New JavaScriptSerializer()
        Dim raw = serializer.Deserialize(Of Dictionary(Of String, Object))(File.ReadAllText(path, Encoding.UTF8))

        ' Every property is overwritten from the file, so the class defaults such as "1.0" and
        ' "annual" become empty strings when their keys are absent; SerializeCanonicalPayload
        ' applies those defaults again.
        Return New XWLicenseFile With {
            .SchemaVersion = GetString(raw, "schemaVersion"),
            .LicenseId = GetString(raw, "licenseId"),
            .Kind = GetString(raw, "kind"),
            .ProductId = GetString(raw, "productId"),
            .CustomerId = GetString(raw, "customerId"),
            .CustomerName = GetString(raw, "customerName"),
            .DeviceId = GetString(raw, "deviceId"),
            .IssuedAtUtc = GetDate(raw, "issuedAtUtc"),
            .ValidFromUtc = GetDate(raw, "validFromUtc"),
            .ExpiresAtUtc = GetDate(raw, "expiresAtUtc"),
            .SignatureAlgorithm = GetString(raw, "signatureAlgorithm"),
            .Signature = GetString(raw, "signature"),
            .Metadata = GetMetadata(raw)
        }
    End Function

    ''' <summary>
    ''' Unparsable dates become MinValue. That passes the rollback check, and last-seen is then
    ''' advanced to now, but in trial mode it makes the trial expire at once, because MinValue plus
    ''' 7 days is already past.
    ''' </summary>
    Private Function LoadTrialState(path As String) As XWTrialState
        If Not File.Exists(path) Then Return Nothing
        Dim serializer As New JavaScriptSerializer()
        Dim raw = serializer.Deserialize(Of Dictionary(Of String, Object))(File.ReadAllText(path, Encoding.UTF8))

        Return New XWTrialState With {
            .FirstRunUtc = GetDate(raw, "firstRunUtc"),
            .LastSeenUtc = GetDate(raw, "lastSeenUtc")
        }
    End Function

    ''' <summary>
    ''' Hand-written JSON uses the same date format and quoting as the signed payload, is saved as
    ''' UTF-8 without a BOM and replaces any earlier file; the folder is created on the first save.
    ''' </summary>
    Private Sub SaveTrialState(filePath As String, state As XWTrialState)
        Dim folder = Path.GetDirectoryName(filePath)
        If Not String.IsNullOrWhiteSpace(folder) Then Directory.CreateDirectory(folder)

        Dim content = "{" & Environment.NewLine &
                      "  ""firstRunUtc"": " & Quote(FormatDate(state.FirstRunUtc)) & "," & Environment.NewLine &
                      "  ""lastSeenUtc"": " & Quote(FormatDate(state.LastSeenUtc)) & Environment.NewLine &
                      "}"
        File.WriteAllText(filePath, content, New UTF8Encoding(False))
    End Sub

    ''' <summary>
    ''' Returns False rather than throwing when the signature is blank, the key cannot be built, the
    ''' signature is not valid base64 or the DER parsing fails.
    ''' </summary>
    Private Function VerifySignature(license As XWLicenseFile, publicKeyPem As String) As Boolean
        If String.IsNullOrWhiteSpace(license.Signature) Then Return False

        Try
            Using rsa = CreateRsaFromPublicKey(publicKeyPem)
                If rsa Is Nothing Then Return False
                Dim payload = Encoding.UTF8.GetBytes(SerializeCanonicalPayload(license))
                Dim signature = Convert.FromBase64String(license.Signature)
                ' RSACryptoServiceProvider.VerifyData with the SHA-256 OID checks a PKCS#1 v1.5
                ' signature over the SHA-256 hash of the payload bytes.
                Return rsa.VerifyData(payload, CryptoConfig.MapNameToOID("SHA256"), signature)
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The payload must match byte for byte what the signer signed: fixed key order, no whitespace,
    ''' and strings escaped by Quote. Customer and device fields appear only when not blank, and a
    ''' blank schemaVersion or kind falls back to "1.0" or "annual". Signature and
    ''' signatureAlgorithm are left out. A license with only the required fields yields
    ''' {"schemaVersion":"1.0","licenseId":...,"kind":"annual","productId":...,"issuedAtUtc":...,"validFromUtc":...,"expiresAtUtc":...,"metadata":{}}.
    ''' </summary>
    Private Function SerializeCanonicalPayload(license As XWLicenseFile) As String
        Dim fields As New List(Of String) From {
            """schemaVersion"":" & Quote(If(String.IsNullOrWhiteSpace(license.SchemaVersion), "1.0", license.SchemaVersion)),
            """licenseId"":" & Quote(license.LicenseId),
            """kind"":" & Quote(If(String.IsNullOrWhiteSpace(license.Kind), "annual", license.Kind)),
            """productId"":" & Quote(license.ProductId)
        }

        If Not String.IsNullOrWhiteSpace(license.CustomerId) Then fields.Add("""customerId"":" & Quote(license.CustomerId))
        If Not String.IsNullOrWhiteSpace(license.CustomerName) Then fields.Add("""customerName"":" & Quote(license.CustomerName))
        If Not String.IsNullOrWhiteSpace(license.DeviceId) Then fields.Add("""deviceId"":" & Quote(license.DeviceId))

        ' Dates are reformatted rather than copied from the file text, so a date written with a
        ' trailing Z or another offset is signed in its UTC "+00:00" form.
        fields.Add("""issuedAtUtc"":" & Quote(FormatDate(license.IssuedAtUtc)))
        fields.Add("""validFromUtc"":" & Quote(FormatDate(license.ValidFromUtc)))
        fields.Add("""expiresAtUtc"":" & Quote(FormatDate(license.ExpiresAtUtc)))
        fields.Add("""metadata"":" & SerializeMetadata(license.Metadata))

        Return "{" & String.Join(",", fields) & "}"
    End Function

    ''' <summary>
    ''' Pairs come out in ordinal key order because the dictionary is sorted with an ordinal
    ''' comparer; null or empty metadata gives "{}".
    ''' </summary>
    Private Function SerializeMetadata(metadata As SortedDictionary(Of String, String)) As String
        If metadata Is Nothing OrElse metadata.Count = 0 Then Return "{}"
        Return "{" & String.Join(",", metadata.Select(Function(pair) Quote(pair.Key) & ":" & Quote(pair.Value))) & "}"
    End Function

    ''' <summary>
    ''' Accepts three key forms: XML RSAKeyValue; a PKCS#1 "RSA PUBLIC KEY" PEM, which is a SEQUENCE
    ''' of modulus and exponent; and otherwise a SubjectPublicKeyInfo, which is a SEQUENCE of an
    ''' AlgorithmIdentifier and a BIT STRING that wraps the PKCS#1 sequence. Malformed DER throws,
    ''' and VerifySignature catches it.
    ''' </summary>
    Private Function CreateRsaFromPublicKey(publicKey As String) As RSACryptoServiceProvider
        If publicKey.TrimStart().StartsWith("<", StringComparison.Ordinal) Then
            Dim xmlRsa As New RSACryptoServiceProvider()
            xmlRsa.FromXmlString(publicKey)
            Return xmlRsa
        End If

        Dim der = DecodePem(publicKey)
        If der Is Nothing OrElse der.Length = 0 Then Return Nothing

        Dim offset As Integer = 0
        ' ReadSequence leaves offset at the first content byte, so the reads that follow step into
        ' the outer sequence rather than past it.
        Dim seq = ReadSequence(der, offset)
        offset = seq.Offset

        If ContainsPemHeader(publicKey, "RSA PUBLIC KEY") Then
            Dim modulus = ReadInteger(der, offset)
            Dim exponent = ReadInteger(der, offset)
            Return RsaFromModulusExponent(modulus, exponent)
        End If

        Dim algorithmIdentifier = ReadSequence(der, offset)
        ' The AlgorithmIdentifier is skipped as a whole by its length; its OID and parameters are
        ' not read.
        offset = algorithmIdentifier.Offset + algorithmIdentifier.Length
        Dim bitString = ReadBitString(der, offset)

        ' The bit-string contents form a new buffer, read from position 0; the inner sequence
        ' header is consumed and its range discarded.
        Dim inner As Integer = 0
        ReadSequence(bitString, inner)
        Dim modulus2 = ReadInteger(bitString, inner)
        Dim exponent2 = ReadInteger(bitString, inner)
        Return RsaFromModulusExponent(modulus2, exponent2)
    End Function

    ''' <summary>
    ''' DER adds a zero sign byte to integers whose high bit is set, and it is removed here: a
    ''' 2048-bit modulus stored as 257 bytes beginning with 00 becomes 256 bytes.
    ''' </summary>
    Private Function RsaFromModulusExponent(modulus As Byte(), exponent As Byte()) As RSACryptoServiceProvider
        Dim rsa As New RSACryptoServiceProvider()
        rsa.ImportParameters(New RSAParameters With {
            .Modulus = TrimLeadingZero(modulus),
            .Exponent = TrimLeadingZero(exponent)
        })
        Return rsa
    End Function

    Private Function DecodePem(pem As String) As Byte()
        ' Drops the "-----" armour lines and joins the base64 body; the key type is not checked
        ' here but by ContainsPemHeader.
        Dim lines = pem.Split(New Char() {ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries) _
            .Where(Function(line) Not line.StartsWith("-----", StringComparison.Ordinal)) _
            .ToArray()

        Return Convert.FromBase64String(String.Join(String.Empty, lines))
    End Function

    Private Function ContainsPemHeader(pem As String, header As String) As Boolean
        ' Matching "BEGIN RSA PUBLIC KEY" without regard to case separates PKCS#1 keys from "BEGIN
        ' PUBLIC KEY" ones.
        Return pem.IndexOf("BEGIN " & header, StringComparison.OrdinalIgnoreCase) >= 0
    End Function

    ''' <summary>
    ''' Returns the start and length of the content, with offset left at the content start so the
    ''' caller can either read inside or skip the sequence.
    ''' </summary>
    Private Function ReadSequence(data As Byte(), ByRef offset As Integer) As AsnRange
        If data(offset) <> &H30 Then Throw New InvalidDataException("ASN.1 sequence expected.")
        offset += 1
        Dim length = ReadLength(data, offset)
        Return New AsnRange With {.Offset = offset, .Length = length}
    End Function

    ''' <summary>
    ''' The bytes are copied raw, sign byte included; RsaFromModulusExponent removes it.
    ''' </summary>
    Private Function ReadInteger(data As Byte(), ByRef offset As Integer) As Byte()
        If data(offset) <> &H2 Then Throw New InvalidDataException("ASN.1 integer expected.")
        offset += 1
        Dim length = ReadLength(data, offset)
        Dim value As Byte() = New Byte(length - 1) {}
        Buffer.BlockCopy(data, offset, value, 0, length)
        offset += length
        Return value
    End Function

    ''' <summary>
    ''' The first content byte gives the count of unused bits; only 0 is accepted, and it is left
    ''' out of the returned bytes, hence the length minus one.
    ''' </summary>
    Private Function ReadBitString(data As Byte(), ByRef offset As Integer) As Byte()
        If data(offset) <> &H3 Then Throw New InvalidDataException("ASN.1 bit string expected.")
        offset += 1
        Dim length = ReadLength(data, offset)
        If data(offset) <> 0 Then Throw New InvalidDataException("Unsupported ASN.1 bit string.")
        offset += 1
        length -= 1
        Dim value As Byte() = New Byte(length - 1) {}
        Buffer.BlockCopy(data, offset, value, 0, length)
        offset += length
        Return value
    End Function

    ''' <summary>
    ''' Short form: a first byte below 0x80 is the length itself. Long form: its low 7 bits count
    ''' the big-endian length bytes that follow, so 82 01 0A reads two bytes and gives 0x010A = 266.
    ''' </summary>
    Private Function ReadLength(data As Byte(), ByRef offset As Integer) As Integer
        Dim first = CInt(data(offset))
        offset += 1
        If (first And &H80) = 0 Then Return first

        Dim byteCount = first And &H7F
        first = 0
        For i = 0 To byteCount - 1
            first = (first << 8) Or CInt(data(offset))
            offset += 1
        Next

        Return first
    End Function

    Private Function TrimLeadingZero(value As Byte()) As Byte()
        ' Only one leading zero is removed, and a one-byte value stays as it is.
        If value IsNot Nothing AndAlso value.Length > 1 AndAlso value(0) = 0 Then Return value.Skip(1).ToArray()
        Return value
    End Function

    ''' <summary>
    ''' Both files sit in one per-user folder, ApplicationData\XWCore\Licensing\&lt;product&gt;.
    ''' </summary>
    Private Function GetPaths() As XWLicensePaths
        Dim folder = GetDefaultDirectory(ProductId)
        Return New XWLicensePaths With {
            .LicenseFilePath = Path.Combine(folder, "license.json"),
            .TrialStateFilePath = Path.Combine(folder, "trial-state.json")
        }
    End Function

    Private Function GetDefaultDirectory(productKey As String) As String
        Dim invalidChars = Path.GetInvalidFileNameChars()
        ' Characters that are invalid in file names become underscores; the current ProductId has
        ' none, so it passes through unchanged.
        Dim safeProduct = New String(productKey.Select(Function(ch) If(invalidChars.Contains(ch), "_"c, ch)).ToArray())
        Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "XWCore", "Licensing", safeProduct)
    End Function

    ''' <summary>
    ''' Copies the license identity into the result, so failed results still show which license was
    ''' checked.
    ''' </summary>
    Private Function CreateLicenseResult(status As XWLicenseStatus, reason As XWLicenseFailureReason, now As DateTimeOffset, message As String, license As XWLicenseFile) As XWLicenseValidationResult
        Dim result = CreateResult(status, reason, now, message, license.ValidFromUtc, license.ExpiresAtUtc)
        result.LicenseId = license.LicenseId
        result.CustomerId = license.CustomerId
        result.CustomerName = license.CustomerName
        Return result
    End Function

    ''' <summary>
    ''' The validity dates stay null when not supplied, as on the rollback and exception paths, and
    ''' DaysRemaining is then 0.
    ''' </summary>
    Private Function CreateResult(
        status As XWLicenseStatus,
        reason As XWLicenseFailureReason,
        now As DateTimeOffset,
        message As String,
        Optional validFromUtc As DateTimeOffset? = Nothing,
        Optional expiresAtUtc As DateTimeOffset? = Nothing) As XWLicenseValidationResult

        Return New XWLicenseValidationResult With {
            .Status = status,
            .FailureReason = reason,
            .CheckedAtUtc = now,
            .Message = message,
            .ValidFromUtc = validFromUtc,
            .ExpiresAtUtc = expiresAtUtc,
            .DaysRemaining = CalculateDaysRemaining(now, expiresAtUtc)
        }
    End Function

    Private Function WithPaths(result As XWLicenseValidationResult, paths As XWLicensePaths) As XWLicenseValidationResult
        result.LicenseFilePath = paths.LicenseFilePath
        result.TrialStateFilePath = paths.TrialStateFilePath
        Return result
    End Function

    ''' <summary>
    ''' Partial days round up: 2.1 days left gives 3 and one hour gives 1; no expiry, or one already
    ''' passed, gives 0.
    ''' </summary>
    Private Function CalculateDaysRemaining(now As DateTimeOffset, expiresAtUtc As DateTimeOffset?) As Integer
        If Not expiresAtUtc.HasValue Then Return 0
        Dim remaining = expiresAtUtc.Value - now
        If remaining <= TimeSpan.Zero Then Return 0
        Return Math.Max(1, CInt(Math.Ceiling(remaining.TotalDays)))
    End Function

    ''' <summary>
    ''' A missing key or a JSON null gives an empty string; numbers and booleans are converted with
    ''' the invariant culture.
    ''' </summary>
    Private Function GetString(data As Dictionary(Of String, Object), key As String) As String
        If Not data.ContainsKey(key) OrElse data(key) Is Nothing Then Return String.Empty
        Return Convert.ToString(data(key), CultureInfo.InvariantCulture)
    End Function

    Private Function GetDate(data As Dictionary(Of String, Object), key As String) As DateTimeOffset
        Dim parsed As DateTimeOffset
        ' AssumeUniversal reads a date without an offset as UTC, and AdjustToUniversal turns the
        ' result into UTC; a failed parse gives MinValue, which ValidateLicenseFile treats as
        ' missing.
        If DateTimeOffset.TryParse(GetString(data, key), CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, parsed) Then
            Return parsed
        End If
        Return DateTimeOffset.MinValue
    End Function

    Private Function GetMetadata(data As Dictionary(Of String, Object)) As SortedDictionary(Of String, String)
        Dim metadata As New SortedDictionary(Of String, String)(StringComparer.Ordinal)
        If Not data.ContainsKey("metadata") OrElse data("metadata") Is Nothing Then Return metadata

        ' Metadata that is not a JSON object is treated as empty and is therefore signed as "{}".
        Dim raw = TryCast(data("metadata"), Dictionary(Of String, Object))
        If raw Is Nothing Then Return metadata

        For Each pair In raw
            ' A JSON null value becomes an empty string here and is signed as "".
            metadata(pair.Key) = Convert.ToString(pair.Value, CultureInfo.InvariantCulture)
        Next

        Return metadata
    End Function

    Private Function Quote(value As String) As String
        ' Produces a quoted, escaped JSON string literal; a null value becomes "".
        Return New JavaScriptSerializer().Serialize(If(value, String.Empty))
    End Function

    Private Function FormatDate(value As DateTimeOffset) As String
        ' Keeps whole seconds only, with the offset shown as +00:00 after conversion to UTC, so
        ' the signer must sign this same truncated form.
        Return value.ToUniversalTime().ToString("yyyy-MM-dd'T'HH:mm:sszzz", CultureInfo.InvariantCulture)
    End Function

    Private Class XWLicensePaths
        Public Property LicenseFilePath As String
        Public Property TrialStateFilePath As String
    End Class

    ''' <summary>
    ''' The persisted clock record: the first run starts the trial, and the last-seen time is the
    ''' high-water mark for rollback checks.
    ''' </summary>
    Private Class XWTrialState
        Public Property FirstRunUtc As DateTimeOffset
        Public Property LastSeenUtc As DateTimeOffset
    End Class

    ''' <summary>
    ''' These defaults apply only to a new instance; LoadLicense overwrites every property from the
    ''' file.
    ''' </summary>
    Private Class XWLicenseFile
        Public Property SchemaVersion As String = "1.0"
        Public Property LicenseId As String = String.Empty
        Public Property Kind As String = "annual"
        Public Property ProductId As String = String.Empty
        Public Property CustomerId As String = String.Empty
        Public Property CustomerName As String = String.Empty
        Public Property DeviceId As String = String.Empty
        Public Property IssuedAtUtc As DateTimeOffset
        Public Property ValidFromUtc As DateTimeOffset
        Public Property ExpiresAtUtc As DateTimeOffset
        Public Property Metadata As New SortedDictionary(Of String, String)(StringComparer.Ordinal)
        Public Property SignatureAlgorithm As String = "RSA-SHA256"
        Public Property Signature As String = String.Empty
    End Class

    ''' <summary>
    ''' The start offset and length of a DER element's content inside its buffer.
    ''' </summary>
    Private Class AsnRange
        Public Property Offset As Integer
        Public Property Length As Integer
    End Class
End Module
