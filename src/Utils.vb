' Provides desktop helpers: a message box forced above other windows, a search for the folder that
' a shortcut's target DLL lives in, path splitting, and checks on formula strings, lists and
' numeric text. The shortcut search relies on GetFileNameFromFullPath and GetFolderFromFileName to
' split each resolved target path. The other functions do not depend on one another.
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.IO
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' Shows the dialog inside the constructor. The caller reads the stored answer afterwards through
''' show.
''' </summary>
Public Class TopMostMessageBox
    Private _result As MsgBoxResult = Nothing

    Public Sub New(prompt As String, button As MessageBoxButtons, icon As MessageBoxIcon, title As String)
        ' A 1x1 form is shown, raised and made topmost, then hidden. It serves as the owner, so
        ' the message box opens above other applications. The form is disposed once the dialog
        ' returns.
        Dim top As New Form

        top.Size = New Size(1, 1)
        top.StartPosition = FormStartPosition.CenterScreen
        top.Show()
        top.Focus()
        top.BringToFront()
        top.TopMost = True
        top.Visible = False

        _result = MessageBox.Show(top, prompt, title, button, icon)
        top.Dispose()
    End Sub

    ''' <summary>
    ''' Does not display anything again. It returns the answer captured when the object was
    ''' constructed.
    ''' </summary>
    Public Function show() As MsgBoxResult
        Return _result
    End Function
End Class
Module Utils

    ''' <summary>
    ''' Searches .lnk files in StartupPath\Custom, then in each direct subfolder one level deep. It
    ''' resolves each shortcut through WshShell and compares the target's file name with
    ''' dllToLookFor, ignoring case. It returns the target folder of the first match, or an empty
    ''' string if nothing matches or any exception occurs.
    ''' </summary>
    Public Function GetShortcutTargetFolder(dllToLookFor As String) As String
        Dim result As New Text.StringBuilder
        Dim CustomFolderName As String
        CustomFolderName = System.Windows.Forms.Application.StartupPath & "\Custom"
        Try
            If (Directory.Exists(CustomFolderName)) Then
                Dim ExistingLNKFiles As New List(Of String)()
                Dim DirectoryInfo As New DirectoryInfo(CustomFolderName)
                Dim fi As FileInfo
                For Each fi In DirectoryInfo.GetFiles("*.lnk")
                    ExistingLNKFiles.Add(CustomFolderName + "\" + fi.Name)
                Next
                Dim LNKFullFileName As String
                For Each LNKFullFileName In ExistingLNKFiles
                    Dim wsh As New IWshRuntimeLibrary.WshShell
                    Dim Shortcut As IWshRuntimeLibrary.IWshShortcut
                    Shortcut = wsh.CreateShortcut(LNKFullFileName)
                    If UCase(GetFileNameFromFullPath(Shortcut.TargetPath)) = UCase(dllToLookFor) Then
                        result.Append(GetFolderFromFileName(Shortcut.TargetPath))
                        ' Exit Try leaves every enclosing loop at once, so only the first match is
                        ' appended.
                        Exit Try
                    End If
                Next

                ' Also search in all subfolders of the Custom folder
                Dim CustomSubfolders() As IO.DirectoryInfo = DirectoryInfo.GetDirectories()
                For Each dir As IO.DirectoryInfo In CustomSubfolders
                    Dim CustomSubFolderName = CustomFolderName + "\" + dir.Name
                    Dim SubDirectoryInfo As New DirectoryInfo(CustomSubFolderName)
                    ' The list is reused for each subfolder, so it is cleared before collecting
                    ' that folder's shortcuts.
                    ExistingLNKFiles.Clear()
                    For Each fi In SubDirectoryInfo.GetFiles("*.lnk")
                        ExistingLNKFiles.Add(CustomSubFolderName + "\" + fi.Name)
                    Next
                    For Each LNKFullFileName In ExistingLNKFiles
                        Dim wsh As New IWshRuntimeLibrary.WshShell
                        Dim Shortcut As IWshRuntimeLibrary.IWshShortcut
                        Shortcut = wsh.CreateShortcut(LNKFullFileName)
                        If UCase(GetFileNameFromFullPath(Shortcut.TargetPath)) = UCase(dllToLookFor) Then
                            result.Append(GetFolderFromFileName(Shortcut.TargetPath))
                            Exit Try
                        End If
                    Next
                Next

            End If
        Catch ex As Exception
            ' Don't worry if we can't find the folder
        End Try
        Return result.ToString()
    End Function

    Public Function GetFileNameFromFullPath( _
        ByVal Filename As String) As String

        ' The greedy .* runs to the last backslash, and the name must end in a dot plus word
        ' characters. For example, "C:\a\b.dll" gives "b.dll". Input with no backslash or no
        ' extension gives an empty string.
        Return Regex.Match(Filename, "^.*\\(?<Name>.*\.\w+)$", RegexOptions.IgnoreCase).Groups("Name").ToString
    End Function

    Public Function GetFolderFromFileName( _
        ByVal Filename As String) As String

        ' Returns everything before the last backslash when the file part has an extension. For
        ' example, "C:\a\b.dll" gives "C:\a".
        Return Regex.Match(Filename, "^(?<Path>.*)\\.*\.\w+$", RegexOptions.IgnoreCase).Groups("Path").ToString
    End Function

    Public Function ValueInComboBox(cb As ComboBox, value As String) As Boolean
        Dim item As String
        ' Each item is converted to String for the comparison.
        For Each item In cb.Items
            If item = value Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function IsSimpleProperty(formula As String) As Boolean
        Dim SimplePropertyRegEx As Regex
        ' Accepts one or more word characters followed by exactly one suffix from &, #, $ or @.
        ' For example, "Total#" matches, but "a+b#" and "Total" do not.
        SimplePropertyRegEx = New Regex("^\w+[\&\#\$\@]$")
        Dim result As Boolean = SimplePropertyRegEx.IsMatch(formula)
        Return result
    End Function

    Public Function IsSimpleStringProperty(formula As String) As Boolean
        Dim StringRegEx As Regex
        ' Accepts only the $ suffix, so "Name$" matches and "Name&" does not.
        StringRegEx = New Regex("^\w+\$$")
        Dim result As Boolean = StringRegEx.IsMatch(formula)
        Return result
    End Function

    Public Function IsInStringList(sl As List(Of String), LookFor As String) As Boolean
        If sl.Count = 0 Then
            Return False
        End If
        ' Both sides are upper-cased, so "abc" finds "ABC".
        Dim L = UCase(LookFor)
        Dim i As String
        For Each i In sl
            If L = UCase(i) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function RemoveHexChars(strInput As String) As String
        If strInput = "" Then Return ""
        ' Removes every character from 0x00 to 0x1F, including tab, CR and LF.
        Return Regex.Replace(strInput, "[\x00-\x1f]", "")
    End Function

    ''' <summary>
    ''' Returns the input unchanged if it passes every check, or an empty string otherwise.
    ''' "Positive" here allows zero.
    ''' </summary>
    Public Function NumberString(stringFromProfileDb As String, mustBePositive As Boolean, mustBeInteger As Boolean) As String
        If stringFromProfileDb = "" Then Return ""
        If Not IsNumeric(stringFromProfileDb) Then Return ""
        If mustBeInteger Then
            ' Any dot rejects integer mode, so "5.0" gives an empty string even though it is
            ' numeric.
            If stringFromProfileDb.Contains(".") Then Return ""
            Try
                ' Values outside the Integer range, such as "3000000000", make CInt throw, and the
                ' Catch returns an empty string.
                Dim myInt As Integer = CInt(stringFromProfileDb)
                If mustBePositive Then
                    If myInt >= 0 Then Return stringFromProfileDb

                    Return ""
                End If
                Return stringFromProfileDb
            Catch ex As Exception
                Return ""
            End Try
        Else
            Try
                Dim myDouble As Double = CDbl(stringFromProfileDb)
                If mustBePositive Then
                    If myDouble >= 0 Then Return stringFromProfileDb
                    Return ""
                End If
                Return stringFromProfileDb
            Catch ex As Exception
                Return ""
            End Try
        End If
    End Function


End Module
