' Assembles Visual Basic source from fixed text plus the fragments that AddSource adds, compiles
' it in memory, then calls two methods of the compiled class by reflection. Call AddSource as
' needed, then Compile, then Run or Call; these last two use the instance and methods that a
' compile with no errors stored. Compile errors are kept for GetErrors rather than thrown.
Imports System.CodeDom.Compiler
Imports System.Reflection

Public NotInheritable Class SourceCompiler

  ''' <summary>
  ''' Opening of the generated unit: the imports, the CITDynCode namespace and the start of class
  ''' SubRoutines, which Compile later creates by that full name.
  ''' </summary>
  Private mDynCode As String = "Imports System.Reflection" & Environment.NewLine & _
  "Imports Microsoft.VisualBasic" & Environment.NewLine & _
  "Imports System.Data" & Environment.NewLine & _
  "Imports System.Data.OleDb" & Environment.NewLine & _
  "Imports System.Data.SQLite" & Environment.NewLine & _
  "Imports System.Windows.Forms" & Environment.NewLine & _
  "Namespace CITDynCode" & Environment.NewLine & _
  "<System.AttributeUsageAttribute(System.AttributeTargets.All)> _" & Environment.NewLine & _
  "Public Class SubRoutines" & Environment.NewLine & _
  String.Empty & Environment.NewLine & _
  String.Empty & Environment.NewLine

  ''' <summary>
  ''' Accumulators that every AddSource call appends to and nothing clears, so each added method
  ''' stays in all later compiles.
  ''' </summary>
  Private mRegionRefs As String = String.Empty

  Private mMethodC1 As String = String.Empty & Environment.NewLine

  Private mMethodHeaders As String = String.Empty

  Private mMethodC2 As String = _
  String.Empty & Environment.NewLine & _
  String.Empty & Environment.NewLine & _
  String.Empty & Environment.NewLine & _
  String.Empty & Environment.NewLine

  Private mMethodCode As String = String.Empty

  Private mClosingCode As String = _
  String.Empty & Environment.NewLine & _
  String.Empty & Environment.NewLine & _
  String.Empty & Environment.NewLine & _
  String.Empty & Environment.NewLine & _
  String.Empty & Environment.NewLine & _
  "End Class" & Environment.NewLine & _
  "End Namespace"

  Private mCompilerErrors As CompilerErrorCollection
  Private mAssembly As Assembly
  Private mSubClass As Object = Nothing
  Private mType As Type
  Private mLoadFileDataMethod As MethodInfo
  Private mRunSqlMethod As MethodInfo

  Public Sub New()
    mCompilerErrors = New CompilerErrorCollection
  End Sub

  Public Function GetErrors() As CompilerErrorCollection
    Return mCompilerErrors
  End Function

  Public Sub SetErrors(value As CompilerErrorCollection)
    mCompilerErrors = value
  End Sub

#Region "Methods"
  Public Sub AddSource(MethodName As String, MethodCode As String)

    ' An empty name skips the call entirely, so no reference, header or body text is added.
    If MethodName <> String.Empty Then

      mRegionRefs &= MethodName & "()" & Environment.NewLine

      mMethodHeaders &= "Public Sub " & MethodName & "()" & Environment.NewLine

      mMethodCode &= String.Empty & MethodName & String.Empty & Environment.NewLine

      ' Bracket-wrapped code drops its first character, is joined into one line and loses every
      ' "&gt;" and "[CDATA". For example, "[a", newline, "b" becomes "ab".
      If Left(MethodCode, 1) = "[" Then

        MethodCode = Mid(MethodCode, 2)
        MethodCode = MethodCode.Replace(Environment.NewLine, String.Empty)
        MethodCode = MethodCode.Replace("&gt;", String.Empty)
        MethodCode = MethodCode.Replace("[CDATA", String.Empty)

        ' For example, name "Foo" with code "[x" appends "Foo {x", a newline, then "EndFoo".
        mMethodCode &= MethodName & " {" & MethodCode & _
         Environment.NewLine & "End" & MethodName & Environment.NewLine

      Else

        ' Code that does not start with "[" is dropped; only the name line and its End line are
        ' appended.
        mMethodCode &= MethodName & " ()" & Environment.NewLine & _
          "End" & MethodName & Environment.NewLine

      End If

    End If

  End Sub

#End Region

  Public Sub Compile()

    Dim provider As VBCodeProvider = New VBCodeProvider

    Try

      Dim cp As CompilerParameters = New CompilerParameters

      cp.CompilerOptions = "/optimize"

      cp.GenerateInMemory = True

      ' The concatenation order sets the layout of the generated unit: opening, name references,
      ' headers, bodies, then the closing class and namespace.
      Dim sCode As String = mDynCode & _
        mRegionRefs & _
        mMethodC1 & _
        mMethodHeaders & _
        mMethodC2 & _
        mMethodCode & _
        mClosingCode

      Try

        Dim results As CompilerResults

        ' The whole unit goes in as one source string, and the resulting assembly is reached
        ' through CompiledAssembly.
        results = provider.CompileAssemblyFromSource(cp, New String() {sCode})

        ' check for compile errors:

        If results.Errors.Count = 0 Then

          ' locate the methods.

          mAssembly = results.CompiledAssembly

          mSubClass = mAssembly.CreateInstance("CITDynCode.SubRoutines")

          mType = mSubClass.GetType()


          ' GetMethod returns Nothing when the compiled class has no public method of that name,
          ' which makes a later Run or Call fail.
          mLoadFileDataMethod = mType.GetMethod("Load_File_Data")

          mRunSqlMethod = mType.GetMethod("Run_SQL_And_Return_Results")

        Else

          ' SetErrors function sets mCompilerErrors  

          SetErrors(results.Errors)

        End If

      Catch e As Exception

        Throw New Exception(e.Message)

      End Try


    Catch e As Exception

      ' Rewrapping keeps only the message, so callers see a plain Exception without the original
      ' type or stack trace.
      Throw New Exception(e.Message)

    End Try

  End Sub

  ''' <summary>
  ''' Only valid after a Compile with no errors; otherwise mLoadFileDataMethod is Nothing.
  ''' </summary>
  Public Sub Run()

    Try

      mLoadFileDataMethod.Invoke(mSubClass, Nothing)

    Catch e As Exception

      Throw New Exception(e.Message)

    End Try

  End Sub

  Public Function [Call](sLoadSQL As String, _
      sStatus As String) As Object

    ' Arguments are passed by position: the SQL text first, the status second.
    Dim parms(1) As Object

    Try

      parms(0) = sLoadSQL

      parms(1) = sStatus

      ' Returns whatever the compiled method returns; if no method was found, the Invoke throws
      ' here and is rewrapped below.
      Return mRunSqlMethod.Invoke(mSubClass, parms)

    Catch e As Exception

      Throw New Exception(e.Message)

    End Try

  End Function

End Class
