' Stand-in VB compiler provider for Mono: Mono's VBCodeProvider generates the page code, Roslyn's vbc (dotnet SDK) compiles it.
Public Class VbCodeProvider
    Inherits Microsoft.VisualBasic.VBCodeProvider

    Private Shared strVbcPath As String

    'Mono's BuildManager (AssemblyBuilder.BuildAssembly) compiles every page batch through this call.
    Public Overrides Function CompileAssemblyFromFile(ByVal options As CompilerParameters, ByVal ParamArray fileNames() As String) As CompilerResults
        Dim objResults As New CompilerResults(options.TempFiles)
        Dim strMonoDir As String = Path.GetDirectoryName(GetType(Object).Assembly.Location)
        If options.OutputAssembly & "" = "" Then
            options.OutputAssembly = options.TempFiles.AddExtension(IIf(options.GenerateExecutable, "exe", "dll"), Not options.GenerateInMemory)
        End If

        Dim sbArgs As New StringBuilder
        With sbArgs
            .Append("""" & GetVbcPath() & """ /nologo /noconfig /nostdlib /utf8output /optionstrict- /optionexplicit+ /optioninfer+ /imports:Microsoft.VisualBasic,System,System.Collections.Generic,System.Linq")
            .Append(" /sdkpath:""" & strMonoDir & """ /libpath:""" & strMonoDir & """")
            .Append(" /target:" & IIf(options.GenerateExecutable, "exe", "library"))
            .Append(" /out:""" & options.OutputAssembly & """")
            .Append(" /r:mscorlib.dll /r:System.dll /r:Microsoft.VisualBasic.dll")
            For Each strRef As String In options.ReferencedAssemblies
                .Append(" /r:""" & strRef & """")
            Next
            If options.IncludeDebugInformation Then .Append(" /debug:portable")
            .Append(" " & options.CompilerOptions & "")
            For Each strFile As String In fileNames
                .Append(" """ & strFile & """")
            Next
        End With

        Dim objInfo As New ProcessStartInfo("dotnet", sbArgs.ToString)
        With objInfo
            .UseShellExecute = False
            .RedirectStandardOutput = True
            .RedirectStandardError = True
        End With
        Dim objProc As Process = Process.Start(objInfo)
        Dim tskErr = objProc.StandardError.ReadToEndAsync()
        Dim strOut As String = objProc.StandardOutput.ReadToEnd() & tskErr.Result
        objProc.WaitForExit()
        objResults.NativeCompilerReturnValue = objProc.ExitCode

        Dim rxLine As New Regex("^(?:(?<file>.*?)\((?<line>\d+)(?:,(?<col>\d+))?\) ?: |vbc : )?(?<kind>error|warning) (?<num>\w+): (?<text>.*)$")
        For Each strLine As String In strOut.Split(New Char() {ChrW(10)})
            strLine = strLine.TrimEnd(ChrW(13))
            If strLine = "" Then Continue For
            objResults.Output.Add(strLine)
            Dim mtLine As Match = rxLine.Match(strLine)
            If Not mtLine.Success Then Continue For
            Dim objErr As New CompilerError
            With objErr
                .FileName = mtLine.Groups("file").Value
                .Line = Val(mtLine.Groups("line").Value)
                .Column = Val(mtLine.Groups("col").Value)
                .IsWarning = (mtLine.Groups("kind").Value = "warning")
                .ErrorNumber = mtLine.Groups("num").Value
                .ErrorText = mtLine.Groups("text").Value
            End With
            objResults.Errors.Add(objErr)
        Next
        If objResults.NativeCompilerReturnValue <> 0 AndAlso Not objResults.Errors.HasErrors Then
            objResults.Errors.Add(New CompilerError("", 0, 0, "", strOut))
        End If

        If objResults.NativeCompilerReturnValue = 0 Then
            objResults.PathToAssembly = options.OutputAssembly
            If options.GenerateInMemory Then
                objResults.CompiledAssembly = Reflection.Assembly.Load(File.ReadAllBytes(options.OutputAssembly))
            Else
                objResults.CompiledAssembly = Reflection.Assembly.LoadFrom(options.OutputAssembly)
            End If
        End If
        Return objResults
    End Function

    'VBC_PATH, else the newest SDK's Roslyn vbc.dll, else the SDKs dotnet lists.
    Private Shared Function GetVbcPath() As String
        If strVbcPath <> "" Then Return strVbcPath
        Dim strPath As String = Environment.GetEnvironmentVariable("VBC_PATH") & ""
        If strPath = "" Then
            Dim lstDirs As New List(Of String)
            If Directory.Exists("/usr/share/dotnet/sdk") Then lstDirs.AddRange(Directory.GetDirectories("/usr/share/dotnet/sdk"))
            If lstDirs.Count = 0 Then
                Dim objInfo As New ProcessStartInfo("dotnet", "--list-sdks")
                objInfo.UseShellExecute = False
                objInfo.RedirectStandardOutput = True
                Dim objProc As Process = Process.Start(objInfo)
                For Each strLine As String In objProc.StandardOutput.ReadToEnd().Split(ChrW(10))
                    Dim mtSdk As Match = Regex.Match(strLine, "^(\S+) \[(.*)\]")
                    If mtSdk.Success Then lstDirs.Add(Path.Combine(mtSdk.Groups(2).Value, mtSdk.Groups(1).Value))
                Next
                objProc.WaitForExit()
            End If
            lstDirs = lstDirs.Where(Function(d) File.Exists(Path.Combine(d, "Roslyn/bincore/vbc.dll"))).OrderBy(Function(d) New Version(Regex.Match(Path.GetFileName(d), "^\d+(\.\d+)*").Value)).ToList()
            If lstDirs.Count = 0 Then Throw New FileNotFoundException("Roslyn vbc.dll not found; set VBC_PATH")
            strPath = Path.Combine(lstDirs.Last(), "Roslyn/bincore/vbc.dll")
        End If
        strVbcPath = strPath
        Return strPath
    End Function
End Class
