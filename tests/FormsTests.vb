Imports System.Reflection
Imports GUI_RADIX

' Forms share one display and the VB default instances, so these tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class FormsTests
    Implements IDisposable

    ''' <summary>
    ''' Raises a mouse event without a real pointer by invoking Control's non-public OnMouseEnter or
    ''' OnMouseLeave through reflection with EventArgs.Empty, so the button's handlers run as if
    ''' hovered.
    ''' </summary>
    Private Shared Sub Hover(ByVal target As Control, ByVal method As String)
        GetType(Control).GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, New Object() {EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Reaches the under-construction page the way a user would: it shows the default table form,
    ''' clicks FLEX, which hides the table and shows the default FormUnderConstruction instance,
    ''' then pumps pending messages before returning that instance.
    ''' </summary>
    Private Shared Function ShowPage() As FormUnderConstruction
        Global.GUI_RADIX.My.MyProject.Forms.FormProdottiTabella.Show()
        Global.GUI_RADIX.My.MyProject.Forms.FormProdottiTabella.ButtonFLEX.PerformClick()
        Application.DoEvents()
        Return Global.GUI_RADIX.My.MyProject.Forms.FormUnderConstruction
    End Function

    Private Shared Sub CloseAll()
        ' Copies OpenForms into a list first, because closing a form removes it from the
        ' collection while it is being enumerated.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Close()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseAll()
        ' The language value lives in a shared module, so a test that changes it must not leak
        ' into the next one.
        VarGlobali.language = "ENG"
    End Sub

    <Fact>
    Public Sub StartOpensTableAndFlexShowsBlankPage()
        Dim app As New Global.GUI_RADIX.My.MyApplication()
        Dim seen As String = Nothing
        ' Runs once the message loop started by app.Run goes idle, after the startup form is
        ' shown; it removes itself first so it fires only once.
        Dim idle As EventHandler =
            Sub()
                RemoveHandler Application.Idle, idle
                Try
                    Dim table = Application.OpenForms.OfType(Of FormProdottiTabella)().Single()
                    seen = table.Visible.ToString()
                    table.ButtonFLEX.PerformClick()
                    Dim page = Application.OpenForms.OfType(Of FormUnderConstruction)().Single()
                    seen &= "," & table.Visible & "," & page.Visible & ",[" & page.TextBoxMSG.Text & "]"
                Catch ex As Exception
                    ' A failure is kept in seen so the final assertion reports it, since an
                    ' exception here would not reach the test.
                    seen = ex.Message
                Finally
                    ' Closing every form ends the message loop, which is what lets app.Run return.
                    CloseAll()
                End Try
            End Sub
        AddHandler Application.Idle, idle
        app.Run(New String() {})
        ' Table visible at start, hidden after FLEX, page visible, and an empty message box.
        Assert.Equal("True,False,True,[]", seen)
    End Sub

    <Fact>
    Public Sub HintsFollowLanguageAndClearOnLeave()
        Dim page = ShowPage()
        Dim hints As New List(Of String)
        ' Nothing is expected to give the same English hints as "ENG".
        For Each lang In New String() {"ITA", "ENG", Nothing}
            VarGlobali.language = lang
            For Each b As Button In New Button() {page.ButtonBACK, page.ButtonEXIT}
                Hover(b, "OnMouseEnter")
                hints.Add(page.TextBoxMSG.Text)
                Hover(b, "OnMouseLeave")
                Assert.Equal("", page.TextBoxMSG.Text)
            Next
        Next
        Assert.Equal("INDIETRO ESCI BACK EXIT BACK EXIT", String.Join(" ", hints))
    End Sub

    <Fact>
    Public Sub BackShowsTableAndClosesPage()
        Dim page = ShowPage()
        page.ButtonBACK.PerformClick()
        Application.DoEvents()
        Assert.True(Global.GUI_RADIX.My.MyProject.Forms.FormProdottiTabella.Visible)
        ' IsDisposed shows the page was closed rather than only hidden.
        Assert.True(page.IsDisposed)
    End Sub

    <Fact>
    Public Sub ExitClosesEveryForm()
        ShowPage().ButtonEXIT.PerformClick()
        Application.DoEvents()
        Assert.Empty(Application.OpenForms.Cast(Of Form)())
    End Sub
End Class
