' Stand-in for the GIS host program, which cannot be had here: it installs a plug-in as an
' installer would (a shell link in the Custom folder beside this program), loads every plug-in
' linked there, creates its GisLinkProgram class with a SisApplication and shows the ribbon group
' it builds. A click runs the button's handler with a new MapModeller over the one map document.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Talbenor.SIS.GisLink.Library

Public Module GisHost
    ''' <summary>Writes a shell link to the plug-in DLL (a Windows path) into the Custom folder.</summary>
    Public Sub Install(pluginPath As String)
        Dim custom = Path.Combine(Application.StartupPath, "Custom")
        Directory.CreateDirectory(custom)
        Dim full = Path.GetFullPath(pluginPath)
        Dim link = New IWshRuntimeLibrary.WshShell().CreateShortcut(Path.Combine(custom, Path.GetFileNameWithoutExtension(full) & ".lnk"))
        link.TargetPath = full.Replace("/"c, "\"c)
        link.Save()
    End Sub

    ''' <summary>Creates the GisLinkProgram class of each linked plug-in; returns the applications made.</summary>
    Public Function LoadPlugins(document As MapDocument) As List(Of SisApplication)
        Dim result As New List(Of SisApplication)
        Dim custom = Path.Combine(Application.StartupPath, "Custom")
        If Not Directory.Exists(custom) Then Return result
        For Each lnk In Directory.GetFiles(custom, "*.lnk")
            Dim target = New IWshRuntimeLibrary.WshShell().CreateShortcut(lnk).TargetPath.Replace("\"c, Path.DirectorySeparatorChar)
            If Not File.Exists(target) Then Continue For
            For Each t In Assembly.LoadFrom(target).GetTypes()
                If t.GetCustomAttributes(GetType(GisLinkProgramAttribute), False).Length = 0 Then Continue For
                Dim app As New SisApplication(document)
                Activator.CreateInstance(t, app)
                result.Add(app)
            Next
        Next
        Return result
    End Function

    Private Function MakeItem(app As SisApplication, button As SisRibbonButton) As ToolStripItem
        Dim item As ToolStripItem
        If button.SubItems.Count > 0 Then
            Dim menu As New ToolStripDropDownButton(button.Text)
            For Each child In button.SubItems
                menu.DropDownItems.Add(MakeItem(app, child))
            Next
            item = menu
        Else
            item = New ToolStripButton(button.Text)
        End If
        item.Enabled = button.Enabled
        item.ToolTipText = button.Description
        If button.Click IsNot Nothing Then AddHandler item.Click, Sub() app.Click(button)
        Return item
    End Function

    ''' <summary>The host window: one tool strip per ribbon group.</summary>
    Public Function MakeWindow(apps As List(Of SisApplication)) As Form
        Dim window As New Form With {.Text = "GIS host", .Size = New Size(900, 200)}
        For Each app In apps
            Dim strip As New ToolStrip With {.Dock = DockStyle.Top, .ShowItemToolTips = True}
            strip.Items.Add(New ToolStripLabel(app.RibbonGroup.Text & ":"))
            For Each b In app.RibbonGroup.Controls
                strip.Items.Add(MakeItem(app, b))
            Next
            window.Controls.Add(strip)
        Next
        Return window
    End Function

    Public Sub Main(args As String())
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        Application.EnableVisualStyles()
        If args.Length > 0 Then Install(args(0))
        Dim document As New MapDocument(Path.Combine(Application.StartupPath, "profile.txt"))
        Application.Run(MakeWindow(LoadPlugins(document)))
    End Sub
End Module
