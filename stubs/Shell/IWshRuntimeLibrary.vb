' Stand-in for the Windows Script Host object model (IWshRuntimeLibrary), which has no COM here.
' CreateShortcut reads a real shell-link (.lnk) file: its header, then LinkInfo's LocalBasePath.
' Save writes the same minimal layout, as an installer would.
Imports System.IO
Imports System.Text

Namespace IWshRuntimeLibrary
    Public Class WshShell
        Public Function CreateShortcut(pathLink As String) As IWshShortcut
            Return New IWshShortcut(pathLink)
        End Function
    End Class

    Public Class IWshShortcut
        Private Const HeaderSize As Integer = &H4C
        Private Const HasLinkTargetIdList As Integer = 1
        Private Const HasLinkInfo As Integer = 2
        Private ReadOnly _pathLink As String
        Public Property TargetPath As String = ""

        Public Sub New(pathLink As String)
            _pathLink = pathLink
            Dim localPath = pathLink.Replace("\"c, Path.DirectorySeparatorChar)
            If File.Exists(localPath) Then TargetPath = ReadTarget(File.ReadAllBytes(localPath))
        End Sub

        Private Shared Function ReadTarget(data As Byte()) As String
            If data.Length < HeaderSize OrElse BitConverter.ToInt32(data, 0) <> HeaderSize Then Return ""
            Dim flags = BitConverter.ToInt32(data, &H14)
            Dim pos = HeaderSize
            If (flags And HasLinkTargetIdList) <> 0 Then pos += 2 + BitConverter.ToUInt16(data, pos)
            If (flags And HasLinkInfo) = 0 Then Return ""
            Dim basePath = pos + BitConverter.ToInt32(data, pos + 16)
            Dim finish = Array.IndexOf(data, CByte(0), basePath)
            Return Encoding.Default.GetString(data, basePath, finish - basePath)
        End Function

        Public Sub Save()
            Dim target = Encoding.Default.GetBytes(TargetPath)
            Using ms As New MemoryStream(), w As New BinaryWriter(ms)
                w.Write(HeaderSize)
                w.Write(New Guid("00021401-0000-0000-C000-000000000046").ToByteArray())
                w.Write(HasLinkInfo)
                w.Write(New Byte(HeaderSize - 24 - 1) {})
                ' LinkInfo: size, header size, flags (VolumeIDAndLocalBasePath), volume id offset,
                ' local base path offset, network offset, common suffix offset, then the strings.
                Dim infoHeader = 28
                Dim volume = New Byte() {16, 0, 0, 0, 3, 0, 0, 0, 0, 0, 0, 0, 16, 0, 0, 0}
                w.Write(infoHeader + volume.Length + target.Length + 2)
                w.Write(infoHeader)
                w.Write(1)
                w.Write(infoHeader)
                w.Write(infoHeader + volume.Length)
                w.Write(0)
                w.Write(infoHeader + volume.Length + target.Length + 1)
                w.Write(volume)
                w.Write(target)
                w.Write(CByte(0))
                w.Write(CByte(0))
                w.Write(0)
                File.WriteAllBytes(_pathLink.Replace("\"c, Path.DirectorySeparatorChar), ms.ToArray())
            End Using
        End Sub
    End Class
End Namespace
