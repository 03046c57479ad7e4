Imports System.IO
Imports System.Reflection
Imports Staad2SESAMlib
Imports Xunit

' The forms of Mono's Windows Forms share one X display: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Writes small STAAD input files into a fresh temporary folder for the tests, and reaches a
''' form's private members the way its own event handlers do.
''' </summary>
Public Module SampleModel
    Public Const FRAME As String =
"STAAD SPACE SAMPLE FRAME
START JOB INFORMATION
ENGINEER TESTS
END JOB INFORMATION
INPUT WIDTH 79
UNIT METER KN
JOINT COORDINATES
1 0 0 0; 2 0 3 0; 3 4 3 0; 4 4 0 0
5 0 3 4; 6 4 3 4
MEMBER INCIDENCES
1 1 2; 2 2 3; 3 3 4
ELEMENT INCIDENCES SHELL
10 2 3 6 5
ELEMENT PROPERTY
10 THICKNESS 0.02
DEFINE MATERIAL START
ISOTROPIC STEEL
E 2.05E+008
POISSON 0.3
DENSITY 76.8195
ALPHA 1.2E-005
DAMP 0.03
END DEFINE MATERIAL
MEMBER PROPERTY AMERICAN
1 3 TABLE ST W14X90
2 PRIS YD 0.4 ZD 0.2
CONSTANTS
MATERIAL STEEL ALL
SUPPORTS
1 FIXED
4 FIXED BUT FY MY
DEFINE PMEMBER
1 2 PMEMBER 1
LOAD 1 LOADTYPE DEAD TITLE DEAD
SELFWEIGHT Y -1
JOINT LOAD
2 FX 10
MEMBER LOAD
2 UNI GY -5
ELEMENT LOAD
10 PR GY -2
LOAD 2 LOADTYPE LIVE TITLE LIVE
JOINT LOAD
3 FY -20
LOAD COMBINATION 3 ULS
1 1.2 2 1.6
PERFORM ANALYSIS
FINISH
"

    ''' <summary>Writes text as name in a new temporary folder and returns the file's path.</summary>
    Public Function WriteModel(text As String, Optional name As String = "model.std") As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "s2s_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, name)
        IO.File.WriteAllText(file, text)
        Return file
    End Function

    ''' <summary>Writes text as a model file, parses it (the log goes beside it as .lis) and returns the model.</summary>
    Public Function ParseModel(text As String, ByRef file As String, Optional withPMember As Boolean = False) As CModel
        file = WriteModel(text)
        Dim model As New CModel
        Assert.True(model.Parse(file, Path.ChangeExtension(file, ".lis"), New CParser.ParseOptions With {.ParsePMember = withPMember}))
        Return model
    End Function

    ''' <summary>Starts a timer that closes every open form but main with result, as a user answers a dialog.</summary>
    Public Function AnswerDialogs(main As Form, result As DialogResult) As Timer
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o IsNot main).ToList
                                       f.DialogResult = result
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Const FLAGS As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    ''' <summary>Calls the private method name of target.</summary>
    Public Function CallPrivate(target As Object, name As String, ParamArray args() As Object) As Object
        Return target.GetType.GetMethod(name, FLAGS).Invoke(target, args)
    End Function

    ''' <summary>Reads the private property or field name of target (a form's controls are properties).</summary>
    Public Function Member(Of T)(target As Object, name As String) As T
        Dim prop As PropertyInfo = target.GetType.GetProperty(name, FLAGS)
        Return CType(If(prop IsNot Nothing, prop.GetValue(target), target.GetType.GetField(name, FLAGS).GetValue(target)), T)
    End Function

    ''' <summary>Sets the private field name of target.</summary>
    Public Sub SetField(target As Object, name As String, value As Object)
        target.GetType.GetField(name, FLAGS).SetValue(target, value)
    End Sub
End Module
