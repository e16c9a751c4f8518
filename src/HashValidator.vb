' A form that checks whether a supplied hash file matches a newly built hash of a chosen file. On
' validate, it requires both paths, reads the export folder from the setup table, and writes a
' fresh hash of the chosen file there under a fixed name. It then compares that temp file byte for
' byte with the supplied one and reports the result in a message box.
Imports Melralin.Solutions.swdbhelper
Imports Melralin.Solutions.globals
Imports Melralin.Solutions.globals.swglobals
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.IO
Imports System

Public Class HashValidator
    Inherits Melralin.Solutions.swfrmStandard.swfrmStandard

    Private pathAndName As String
    ''' <summary>
    ''' Fixed name, so every validation targets the same temp path in the export folder.
    ''' </summary>
    Dim fileName As String = "temp.hash"

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        btnBrowseHash.AllFiles = True
        btnBrowseFile.AllFiles = True

    End Sub

    Private Function isValidateForm() As Boolean
        ' In VB, comparing a String to Nothing with = also matches an empty string, so a blank box
        ' fails here.
        If txtHash.Text = Nothing Then
            MessageBox.Show("Hash file not selected. ")
            Return False
        ElseIf txtFile.Text = Nothing Then
            MessageBox.Show("Original file not selected. ")
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub pbValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbValidate.Click
        If isValidateForm() Then
            Dim tempfile As String
            Try

                Dim Temp As SqlClient.SqlDataReader

                Dim sel As String
                sel = "select ccr_path from mu_setup"


                Temp = SwDBHelper.dbHelper.ExecuteReader(SwGlobals.gDBConnection1, CommandType.Text, sel)
                ' With several setup rows the last path wins; with none, tempfile stays Nothing
                ' and is caught below.
                While Temp.Read
                    tempfile = sNullToEmpty(Temp("ccr_path")) + "\" + fileName
                End While
                Temp.Close()
            Catch ex As Exception
                MessageBox.Show(ex.ToString)
                Exit Sub
            End Try
            If tempfile Is Nothing Then
                MessageBox.Show("Export path not found in setup. ")
                Exit Sub
            End If
            ' The hash must be written before the comparison reads it.
            CreateHashFile(txtFile.Text, tempfile, 2)
            CompareFiles(txtHash.Text, tempfile)
        End If
    End Sub

    Private Sub CompareFiles(ByVal OringialHashPath As String, ByVal tempHashPath As String)

        Dim Compare1Stream As Stream = File.OpenRead(OringialHashPath)
        Dim Compare2Stream As Stream
        Try
            Compare2Stream = File.OpenRead(tempHashPath)
        Catch
            Compare1Stream.Close()
            Throw
        End Try

        ' Files of different lengths cannot match, so the byte loop is skipped.
        If (Compare1Stream.Length <> Compare2Stream.Length) Then

            MessageBox.Show("The file does not match the hash that was supplied.")

            Compare1Stream.Close()
            Compare2Stream.Close()

        Else

            Dim b1, b2 As Integer
            Do
                b1 = Compare1Stream.ReadByte()
                b2 = Compare2Stream.ReadByte()

                If (b1 <> b2) Then

                    MessageBox.Show("The file does not match the hash that was supplied.")

                    Compare1Stream.Close()
                    Compare2Stream.Close()
                    Exit Sub
                End If
            Loop Until b1 = -1
            MessageBox.Show("The supplied hash file matches the original file.")


            Compare1Stream.Close()
            Compare2Stream.Close()

        End If

    End Sub

    Private Sub Hash()

        CreateHashFile(txtFile.Text, fileName, 2)

    End Sub
End Class
