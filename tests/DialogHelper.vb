Imports System.Linq

''' <summary>
''' Answers the modal dialogs that would block a test. Call Answer before the call that opens the
''' dialog: a WinForms timer on the test's thread then waits for a new modal form and acts on it.
''' The ready-made answers follow how Mono's WinForms builds its dialogs: a file dialog is a form
''' with a file-name ComboBox (the one of style DropDown) and a "Save" or "Open" button; a message
''' box is a form with one button per answer ("Yes", "No", "OK", "Cancel"...).
''' Example: Answer(TypeFileName("essai.cube")) : dlg.ShowDialog()
''' </summary>
Public Module DialogHelper

    ''' <summary>
    ''' Every 200 ms, looks for the newest visible modal form that was not open when Answer was
    ''' called, and runs action on it once. Gives up after timeoutMs. An action that fails writes
    ''' its error to the console and closes the form, so the test does not hang.
    ''' </summary>
    Public Sub Answer(action As Action(Of Form), Optional timeoutMs As Integer = 30000)
        Dim known As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim started = DateTime.Now
        Dim t As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick,
            Sub()
                Dim f = Application.OpenForms.Cast(Of Form)().
                    LastOrDefault(Function(x) x.Modal AndAlso x.Visible AndAlso Not known.Contains(x))
                If f Is Nothing AndAlso (DateTime.Now - started).TotalMilliseconds < timeoutMs Then Return
                t.Stop()
                t.Dispose()
                If f Is Nothing Then Return
                Try
                    action(f)
                Catch ex As Exception
                    Console.Error.WriteLine("DialogHelper: " & ex.ToString())
                    f.Close()
                End Try
            End Sub
        t.Start()
    End Sub

    ''' <summary>For a file dialog: types fileName and presses Save (or Open).</summary>
    Public Function TypeFileName(fileName As String) As Action(Of Form)
        Return Sub(f)
                   Dim box = AllControls(f).OfType(Of ComboBox)().
                       First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                   box.Text = fileName
                   Dim ok = AllControls(f).OfType(Of Button)().
                       First(Function(b) b.Visible AndAlso (b.Text = "Save" OrElse b.Text = "Open"))
                   ok.PerformClick()
               End Sub
    End Function

    ''' <summary>For a message box or any form: presses the button whose text is given ("No", "OK"...).</summary>
    Public Function PressButton(text As String) As Action(Of Form)
        Return Sub(f) FindButton(f, text).PerformClick()
    End Function

    ''' <summary>Closes whatever form appeared.</summary>
    Public Sub CloseDialog(f As Form)
        f.Close()
    End Sub

    ''' <summary>The visible button whose text, without its "&amp;" mnemonic, is text.</summary>
    Public Function FindButton(root As Control, text As String) As Button
        Return AllControls(root).OfType(Of Button)().
            First(Function(b) b.Visible AndAlso b.Text.Replace("&", "") = text)
    End Function

    ''' <summary>All the controls under root, depth first.</summary>
    Public Iterator Function AllControls(root As Control) As IEnumerable(Of Control)
        For Each c As Control In root.Controls
            Yield c
            For Each d In AllControls(c)
                Yield d
            Next
        Next
    End Function

End Module
