Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Talbenor.SIS.GisLink.Library

''' <summary>
''' The host as the tests see it: the plug-in installed in the Custom folder, one map document
''' with its own profile, a fresh database per test, and the message boxes the jobs show, answered
''' and recorded.
''' </summary>
Public Module TestHost
    Private _installed As Boolean
    ''' <summary>The plug-in as the host made it, made once: its audit file is named to the second.</summary>
    Private _plugin As Object
    Public ReadOnly Property Messages As New List(Of String)
    Public Property Document As MapDocument
    Public ReadOnly Property WorkFolder As String = Path.Combine(Path.GetTempPath(), "wm-tests")

    ''' <summary>A fresh map document and database, as Data > New would leave them.</summary>
    Public Function Start(Optional withDatabase As Boolean = True) As MapModeller
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        If Not _installed Then
            GisHost.Install(Path.Combine(Application.StartupPath, "TalbenorWorkloadModeller.dll"))
            Answering(Sub() _plugin = Activator.CreateInstance(GetType(Talbenor.WorkloadModeller.ClassWorkloadModeller), New SisApplication(New MapDocument(""))))
            _installed = True
        End If
        Directory.CreateDirectory(WorkFolder)
        Messages.Clear()
        Document = New MapDocument("")
        Talbenor.WorkloadModeller.Globals.DatabaseName = ""
        If withDatabase Then
            Dim db = NewFile(".mdb")
            File.Copy(Path.Combine(Application.StartupPath, "DatabaseTemplate.mdb"), LocalPath(db))
            Document.SetProfile("WorkloadModeller::DatabaseName$", db)
            Answering(Sub() Talbenor.WorkloadModeller.Globals.DatabaseOpen(New MapModeller(Document)))
        End If
        Return New MapModeller(Document)
    End Function

    ''' <summary>A new file name in the work folder, written as the Windows path the plug-in expects.</summary>
    Public Function NewFile(extension As String) As String
        Return Path.Combine(WorkFolder, Guid.NewGuid().ToString("N") & extension).Replace("/"c, "\"c)
    End Function

    Public Function LocalPath(windowsPath As String) As String
        Return windowsPath.Replace("\"c, "/"c)
    End Function

    ''' <summary>
    ''' Runs an action that may show message boxes or modal dialogs: each message box that opens
    ''' is recorded in Messages and closed with answer; other modal forms go to onDialog.
    ''' </summary>
    Public Sub Answering(action As Action, Optional answer As DialogResult = DialogResult.OK,
                         Optional onDialog As Action(Of Form) = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        Dim dispatched As New HashSet(Of Form)
        Dim started = DateTime.Now
        AddHandler timer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form).ToList()
                    If DateTime.Now - started > TimeSpan.FromSeconds(30) Then
                        ' A dialog nobody answers would hang the run: close it and say so.
                        Messages.Add("Timed out with " & f.Name & " open")
                        f.Close()
                    ElseIf f.GetType().Name = "MessageBoxForm" Then
                        If Not dispatched.Add(f) Then Continue For
                        Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        Messages.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                        f.DialogResult = answer
                        f.Close()
                    ElseIf f.Modal AndAlso onDialog IsNot Nothing AndAlso f.IsHandleCreated AndAlso dispatched.Add(f) Then
                        ' Posted, so a dialog that opens another runs outside this tick.
                        Dim target = f
                        f.BeginInvoke(New Action(Sub() onDialog(target)))
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>Answers a file dialog: types the path as the file name and presses Save or Open.</summary>
    Public Function FileDialogAnswer(fileName As String) As Action(Of Form)
        Return Sub(f)
                   If f.GetType().Name <> "DialogForm" Then Return
                   f.Controls.OfType(Of ComboBox)().First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle <> ComboBoxStyle.DropDownList).Text = fileName
                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
               End Sub
    End Function

    ''' <summary>Runs a ribbon handler of the plug-in with a new MapModeller, as a click would.</summary>
    Public Sub Click(handler As String, Optional onDialog As Action(Of Form) = Nothing)
        Messages.Clear()
        Dim method = _plugin.GetType().GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance)
        Answering(Sub() method.Invoke(_plugin, {Nothing, New SisClickArgs(New MapModeller(Document))}), DialogResult.OK, onDialog)
    End Sub

    ''' <summary>Shows a form modally as the ribbon handlers do, runs the steps inside it, then closes it.</summary>
    Public Sub ShowAndDrive(form As Form, steps As Action, Optional onDialog As Action(Of Form) = Nothing,
                            Optional answer As DialogResult = DialogResult.OK)
        Dim failure As Exception = Nothing
        AddHandler form.Shown, Sub()
                                   Try
                                       steps()
                                   Catch ex As Exception
                                       failure = ex
                                   Finally
                                       form.Close()
                                   End Try
                               End Sub
        Answering(Sub() form.ShowDialog(), answer, Sub(f)
                                                       If f IsNot form AndAlso onDialog IsNot Nothing Then onDialog(f)
                                                   End Sub)
        form.Dispose()
        If failure IsNot Nothing Then Throw New Exception("In " & form.Name & ": " & failure.Message, failure)
    End Sub

    Public Function Query(sql As String) As List(Of Object())
        Dim rows As New List(Of Object())
        Using cn As New SQLite.SQLiteConnection("Data Source=" & LocalPath(Talbenor.WorkloadModeller.Globals.DatabaseName)),
              cmd As New SQLite.SQLiteCommand(sql, cn)
            cn.Open()
            Using r = cmd.ExecuteReader()
                While r.Read()
                    ' Values as stored: a DATE column holds a day number, not text.
                    rows.Add(Enumerable.Range(0, r.FieldCount).Select(
                        Function(i) As Object
                            Select Case r.GetFieldAffinity(i)
                                Case SQLite.TypeAffinity.Double : Return r.GetDouble(i)
                                Case SQLite.TypeAffinity.Int64 : Return r.GetInt64(i)
                                Case SQLite.TypeAffinity.Text : Return r.GetString(i)
                                Case Else : Return Nothing
                            End Select
                        End Function).ToArray())
                End While
            End Using
        End Using
        Return rows
    End Function
End Module
