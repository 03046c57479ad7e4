Imports System.IO
Imports System.Reflection
Imports Staad2SESAM
Imports Xunit

''' <summary>
''' frmMain's own code behind the licence check: the form is created and its fields set as its
''' Load handler would, then its private members are called as the program calls them.
''' </summary>
Public Class Staad2SESAMTests
    Private Const FLAGS As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Private Shared Function Invoke(form As frmMain, name As String, ParamArray args() As Object) As Object
        Return GetType(frmMain).GetMethod(name, FLAGS).Invoke(form, args)
    End Function

    Private Shared Function Control(Of T)(form As frmMain, name As String) As T
        Return CType(GetType(frmMain).GetProperty(name, FLAGS).GetValue(form), T)
    End Function

    <Fact>
    Public Sub LicenceCheckAnswersNo()
        Using form As New frmMain
            Assert.False(CBool(Invoke(form, "CheckValidLicense")))
        End Using
    End Sub

    <Fact>
    Public Sub ConvertWritesLogAndScriptBesideTheModel()
        Dim file As String = WriteModel(FRAME)
        Using form As New frmMain
            Control(Of TextBox)(form, "txtGenieTolerance").Text = "0.001"
            Control(Of TextBox)(form, "txtStaadModelFile").Text = file
            Invoke(form, "Convert", form, EventArgs.Empty, True)
            Assert.True(IO.File.Exists(Path.ChangeExtension(file, ".lis")))
            Assert.Contains("Bm1 = Beam(", IO.File.ReadAllText(Path.ChangeExtension(file, ".js")))
            Dim summary As String = Control(Of RichTextBox)(form, "rtModelSummary").Text
            Assert.Contains("Coordinates: 6", summary)
            Assert.Contains("There are 3 2D elements in the model.", summary)
            Assert.True(Control(Of Button)(form, "btnSections").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub ConvertIsEnabledOnlyForAnExistingFile()
        Dim file As String = WriteModel(FRAME)
        Using form As New frmMain
            Dim box As TextBox = Control(Of TextBox)(form, "txtStaadModelFile")
            box.Text = file & ".missing"
            Assert.False(Control(Of Button)(form, "btnParse").Enabled)
            box.Text = file
            Assert.True(Control(Of Button)(form, "btnParse").Enabled)
            Assert.False(Control(Of Button)(form, "btnSections").Enabled)
        End Using
    End Sub
End Class
