' Helper routines for clipboard copying, INI-file access through the Windows profile functions,
' mail header encoding and the CRAM-MD5 answer. The INI helpers share one key convention,
' "section.name.type" with type int, str or bool. read_ini_int and read_ini_str wrap read_ini_file
' for a single key. write_ini_file stores booleans as 1 or 0, so they read back through the bool
' path.
Imports System.Text
Module lib_common

    ''' <summary>
    ''' If the clipboard call throws, this returns False and puts the exception text into message.
    ''' On success, message is left untouched. flag is passed as SetDataObject's copy argument.
    ''' </summary>
    Public Function send_clipboard(ByVal data As DataObject, ByRef message As String, Optional ByVal flag As Boolean = False) As Boolean

        Dim bFlg As Boolean

        bFlg = True

        Try
            Clipboard.SetDataObject(data, flag)
        Catch ex As Exception
            bFlg = False
            message = ex.Message
        End Try

        Return bFlg

    End Function


    ''' <summary>
    ''' Returns True as soon as any key has at least three dot-separated parts, even if writing it
    ''' then fails. An exception on one key is swallowed, so the remaining keys are still written.
    ''' Example: "mail.port.int" with value 25 writes port=25 in section [mail].
    ''' </summary>
    Public Function write_ini_file(ByVal fname As String, ByVal ht As Hashtable) As Boolean
        Dim ret As Boolean = 0
        Dim key As String
        Dim sect As String
        Dim val As String
        Dim typ As String
        Dim tok As String() = Nothing
        Dim vl

        If ht Is Nothing Then
            Return ret
        End If
        If ht.Count > 0 Then
            For Each key In ht.Keys
                tok = Split(key, ".")
                If tok.Length >= 3 Then
                    ret = 1
                    sect = tok(0)
                    val = tok(1)
                    typ = tok(2)
                    Try
                        If typ = "bool" Then
                            If CBool(ht(key)) = True Then
                                vl = 1
                            Else
                                vl = 0
                            End If
                        Else
                            vl = ht(key)
                        End If
                        WritePrivateProfileString(sect, val, vl, fname)
                    Catch e As Exception
                    End Try
                End If
            Next
        End If
        
        Return ret
    End Function

    ''' <summary>
    ''' The key must carry its type suffix, e.g. "mail.port.int". The function returns 0 when the
    ''' file is missing.
    ''' </summary>
    Public Function read_ini_int(ByVal fname As String, ByVal str As String) As Integer
        Dim ht As New Hashtable
        Dim keys() As String

        ReDim keys(0)
        keys(0) = str

        If Not read_ini_file(fname, keys, ht) Then
            read_ini_int = 0
        Else
            read_ini_int = CInt(ht(str))
        End If

    End Function
    Public Function read_ini_str(ByVal fname As String, ByVal str As String) As String
        Dim ht As New Hashtable
        Dim keys() As String

        ReDim keys(0)
        keys(0) = str

        If Not read_ini_file(fname, keys, ht) Then
            read_ini_str = ""
        Else
            read_ini_str = CStr(ht(str))
        End If

    End Function
    ''' <summary>
    ''' Returns False only when key is empty or the file is missing; otherwise it returns True, even
    ''' if nothing was read. Values already in ht serve as defaults for entries absent from the
    ''' file, so callers can preload fallbacks. Keys with an unknown type or fewer than three parts
    ''' are skipped.
    ''' </summary>
    Public Function read_ini_file(ByVal fname As String, ByVal key() As String, ByRef ht As Hashtable) As Boolean
        Dim i As Integer
        Dim val, sect, str, typ As String, tkey() As String
        Dim res

        Dim theString As StringBuilder

        If key Is Nothing Then
            Return 0
        End If
        If key.Length <= 0 Then
            Return 0
        End If

        If ht Is Nothing Then ht = New Hashtable

        If Not System.IO.File.Exists(fname) Then
            Return 0
        End If

        theString = New StringBuilder
        theString.Capacity = 1024 * 64


        For i = 0 To key.Length - 1


            str = key(i)
            tkey = Split(str, ".")
            If tkey.Length >= 3 Then
                sect = tkey(0)
                val = tkey(1)
                typ = tkey(2)

                res = Nothing


                If typ = "int" Then
                    Dim def As Integer = 0
                    If ht.Contains(str) Then
                        def = ht(str)
                    End If
                    res = GetPrivateProfileInt(sect, val, def, fname)
                ElseIf typ = "str" Then
                    Dim def As String = ""
                    If ht.Contains(str) Then
                        def = ht(str)
                    End If
                    GetPrivateProfileString(sect, val, def, theString, theString.Capacity, fname)
                    res = theString.ToString
                ElseIf typ = "bool" Then
                    Dim def As Integer = 0
                    If ht.Contains(str) Then
                        If CBool(ht(str)) = True Then def = 1
                    End If
                    ' A stored nonzero number reads as True, and 0 reads as False.
                    res = GetPrivateProfileInt(sect, val, def, fname)
                    If CInt(res) Then
                        res = True
                    Else
                        res = False
                    End If
                End If
                If Not res Is Nothing Then
                    If ht.ContainsKey(key(i)) Then
                        ht(key(i)) = res
                    Else
                        ht.Add(key(i), res)
                    End If
                End If
            End If

        Next

        Return 1
    End Function

    ''' <summary>
    ''' Builds an encoded-word of the form =?charset?B?base64?= with the encoding's BodyName as
    ''' charset. For example, "A" in UTF-8 becomes =?utf-8?B?QQ==?=.
    ''' </summary>
    Public Function EncodeMailHeader(ByVal str As String, ByVal enc As System.Text.Encoding) As String
        Dim s As String

        s = Convert.ToBase64String(enc.GetBytes(str))

        s = String.Format("=?{0}?B?{1}?=", enc.BodyName, s)

        EncodeMailHeader = s
    End Function

    ''' <summary>
    ''' Keys HMAC-MD5 with the ASCII bytes of the password and hashes the base64-decoded server
    ''' challenge. It writes the 16-byte digest as 32 lowercase hex digits and returns base64 of
    ''' "user digest". An invalid challenge is caught and yields an empty string.
    ''' </summary>
    Public Function AuthenticateCRAM_MD5(ByVal challenge As String, ByVal user As String, ByVal pass As String) As String
        Dim hmacMd5 As New System.Security.Cryptography.HMACMD5(System.Text.Encoding.ASCII.GetBytes(pass))
        Dim ret As String = ""

        Try
            Dim challengeBytes As Byte() = Convert.FromBase64String(challenge)
            Dim hashBytes As Byte() = hmacMd5.ComputeHash(challengeBytes)

            Dim hash As String = ""
            For Each b As Byte In hashBytes
                hash &= b.ToString("x02")
            Next

            ret = Convert.ToBase64String(Encoding.ASCII.GetBytes(String.Format("{0} {1}", user, hash)))
        Catch ex As Exception
        End Try

        Return ret
    End Function

End Module
