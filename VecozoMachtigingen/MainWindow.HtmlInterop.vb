' Fetches a PDF from a remote server over HTTPS with a client certificate, saves it into a patient
' folder, opens it and records it in the Letters table. The enclosing window supplies the shared
' connection con, CurrentPatient, GetCurrentPath and the base URL. Control runs in a fixed order:
' open the connection, POST the form data, choose a folder and a free file name, copy the response
' to disk, start the file, then insert the database row. Each outcome is reported in a message box
' and also returned as a string beginning "0:" for success or "1:" for failure.
Imports System.IO
Imports Microsoft.Web.WebView2
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class MainWindow
    Inherits Window
#Region "Classes"
    ''' <summary>
    ''' The class is COM-visible so it can be exposed as a host object to the web page, and each
    ''' result string goes back to that script.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(True)>
    Public Class HtmlInteropInternalClass
        ''' <summary>
        ''' pdfmaker is appended to the base URL, and postdata is sent unchanged as the form-encoded
        ''' request body.
        ''' </summary>
        Public Function BewaarPDF(ByVal pdfmaker As String, ByVal postdata As String) As String
            Dim retVal = String.Empty
            ' State is a flag set, so the connection is opened only when the Open bit is clear. If
            ' opening fails, the method returns before any request is made.
            If (con.State And ConnectionState.Open) = 0 Then
                Try
                    con.Open()
                Catch ex As Exception
                    MessageBox.Show("HtmlInteropInternalClass fout: " & ex.Message, "MeldaVik", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.Cancel)
                    retVal = "1: De verbinding kan niet worden gemaakt. De PDF is NIET opgeslagen"
                    Return retVal
                End Try
            End If

            Try
                Dim encoding As New Text.UTF8Encoding(True)
                ' GetBytes never emits a byte-order mark, whatever the constructor flag, so the
                ' body is the plain UTF-8 of postdata.
                Dim thebytes As Byte() = encoding.GetBytes(postdata)
                Dim therequest As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(URLVecozoMachtigingenBase & pdfmaker)
                therequest.Method = "POST"
                therequest.ContentType = "application/x-www-form-urlencoded"
                ' With no certificate configured, nothing is sent and the method returns "1:".
                If Not GetVecozoMachtigingenCertificates() Is Nothing Then
                    therequest.ClientCertificates.Add(GetVecozoMachtigingenCertificates())
                    ' ContentLength must be set before GetRequestStream, because the header is
                    ' fixed once the stream is opened.
                    therequest.ContentLength = thebytes.Length

                    Dim thestream As IO.Stream = therequest.GetRequestStream
                    thestream.Write(thebytes, 0, thebytes.Length)
                    thestream.Close()

                    ' GetResponse throws on an error HTTP status, and the outer handler reports
                    ' that as a failed fetch.
                    Dim theresult As IO.Stream = therequest.GetResponse.GetResponseStream()
                    Dim PDF_File_Name As String

                    Dim newpath As DirectoryInfo = Nothing
                    PDF_File_Name = "VecozoMachtigingen Support "
                    PDF_File_Name &= FilteredFileName(Format(Val(CurrentPatient.Patient_ID), ("(#0) 0000-0")))
                    PDF_File_Name &= " "
                    PDF_File_Name &= Today.Year.ToString
                    ' Month and day are zero-padded, so month 3 becomes "03" and names sort by
                    ' date.
                    PDF_File_Name &= "-" & Format(Today.Month, "00")
                    PDF_File_Name &= "-" & Format(Today.Day, "00")

                    Dim NewFileName = String.Empty
                    Dim File_Type = ".pdf"

                    ' CreateDirectory returns the existing folder when it already exists, so
                    ' repeated calls are harmless.
                    newpath = Directory.CreateDirectory(GetCurrentPath())
                    Dim iterator As Integer = 0
                    ' A subfolder named "0" under the current path sends files to a per-patient
                    ' subfolder, which is created if needed.
                    If Dir(GetCurrentPath() & "\0", FileAttribute.Directory) <> "" Then
                        newpath = Directory.CreateDirectory(GetCurrentPath() & CurrentPatient.PatientNr & "\")
                        ' The suffix starts at 1 and increases until Dir finds no such file. If _1
                        ' and _2 exist, _3 is used.
                        Do
                            iterator += 1
                            NewFileName = newpath.FullName & PDF_File_Name & "_" & iterator.ToString & File_Type
                        Loop Until Dir(NewFileName, FileAttribute.Normal) = ""
                    Else
                        ' Without the "0" marker, an existing patient folder is still used.
                        ' Otherwise the file goes directly into the current path.
                        If Dir(GetCurrentPath() & "\" & CurrentPatient.PatientNr, FileAttribute.Directory) <> "" Then
                            Do
                                iterator += 1
                                NewFileName = newpath.FullName & CurrentPatient.PatientNr & "\" & PDF_File_Name & "_" & iterator.ToString & File_Type
                            Loop Until Dir(NewFileName, FileAttribute.Normal) = ""
                        Else
                            Do
                                iterator += 1
                                NewFileName = newpath.FullName & PDF_File_Name & "_" & iterator.ToString & File_Type
                            Loop Until Dir(NewFileName, FileAttribute.Normal) = ""
                        End If
                    End If
                    Try
                        Using fs As FileStream = File.Create(NewFileName)
                            ' A VB array bound of 4096 gives 4097 bytes. The loop stops when Read
                            ' returns 0, and that final pass writes nothing.
                            Dim data(4096) As Byte
                            Dim lengte As Integer = 0
                            Do
                                lengte = theresult.Read(data, 0, data.Length)
                                fs.Write(data, 0, lengte)
                            Loop Until (lengte = 0)
                            fs.Close()
                        End Using
                        ' If the file is not found after writing, neither branch sets retVal, so
                        ' an empty string is returned.
                        If Dir(NewFileName, FileAttribute.Normal) <> "" Then
                            ' The file is opened before the database insert, so the user sees it
                            ' even if the insert fails.
                            Process.Start(NewFileName)
                            Try
                                Dim insertLetter As String = String.Empty
                                insertLetter = "INSERT INTO Letters(Patient_ID, Letters_URL)"
                                insertLetter &= "VALUES (?, ?)"
                                ' Dir returns only the file-name part of NewFileName.
                                Dim letterURL As String = Replace(Dir(NewFileName, FileAttribute.Normal), GetCurrentPath, "")  ' URL zonder hele pad naar map - wordt bij gebruik opgeplakt.
                                ' OleDb binds "?" placeholders by position, so parameters must be
                                ' added in column order. Their names are ignored.
                                Dim Command As New OleDb.OleDbCommand(insertLetter, con)
                                Command.Parameters.AddWithValue("@Patient_ID", CurrentPatient.Patient_ID)
                                Command.Parameters.AddWithValue("@Letters_URL", letterURL)
                                Command.ExecuteNonQuery()
                                retVal = "0: De PDF is door MeldaVik in de patiëntenmap opgeslagen."
                            Catch exdb As OleDb.OleDbException
                                MessageBox.Show("HtmlInteropInternalClass. OleDbException: " & exdb.Message, "MeldaVik", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.Cancel)
                                retVal = "1: De PDF is NIET opgeslagen."
                            Catch ex As Exception
                                MessageBox.Show("HtmlInteropInternalClass fout: " & ex.Message, "MeldaVik", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.Cancel)
                                retVal = "1: De PDF is NIET opgeslagen."
                            End Try
                        End If
                    Catch exfile As Exception
                        MsgBox("Het opslaan van de PDF is mislukt:" & Environment.NewLine & Environment.NewLine & exfile.Message, MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                        retVal = "1: De PDF is NIET opgeslagen."
                    End Try
                Else
                    MsgBox("Het certificaat voor VecozoMachtigingen is niet ingesteld.", MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                    retVal = "1: De PDF is NIET opgeslagen."
                End If

            Catch ex As Exception
                MsgBox("VecozoMachtigingenPDF: Het ophalen van de PDF is mislukt:" & Environment.NewLine & Environment.NewLine & ex.Message, MsgBoxStyle.Information Or MsgBoxStyle.MsgBoxSetForeground, "MeldaVik")
                retVal = "1: De PDF is NIET opgeslagen."
            End Try
            Return retVal

        End Function

    End Class

#End Region

End Class
