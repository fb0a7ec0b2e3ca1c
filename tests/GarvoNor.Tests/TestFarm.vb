' The modules keep their state in module-level variables, so no two tests run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestFarm

    ''' <summary>A new folder holding farm.xml: two site collections in one web application.</summary>
    Public Function NewRunDir() As String
        ' Each call makes a new unique folder, so runs never share farm.xml or output files.
        Dim strDir As String = Directory.CreateTempSubdirectory("garvonor").FullName
        ' The hr library has four top-level files, two of which the listing skips, plus one file
        ' in Archive. The team web's library can only be reached by opening that web, and Invoices
        ' has no files or alias.
        Dim xFarm As XElement =
            <Farm>
                <WebApplication>
                    <Site Url="http://intranet/sites/hr">
                        <Library Title="Shared Documents" EmailAlias="hrdocs" Author="CORP\alice" Created="2024-01-05">
                            <File Name="report.doc" Length="2048" Author="Alice" CheckOutType="Online" CheckedOutByUser="Carol" CheckInComment="draft"/>
                            <File Name="budget.v2.xls" Length="10"/>
                            <File Name="AllItems.aspx"/>
                            <File Name="Template.DOC"/>
                            <Folder Name="Archive"><File Name="old#1.doc" Length="5"/></Folder>
                        </Library>
                        <Web Name="team"><Library Title="Team Docs" Author="CORP\erin"/></Web>
                    </Site>
                    <Site Url="http://intranet/sites/finance">
                        <Library Title="Invoices" Author="CORP\frank" Created="2023-11-30"/>
                    </Site>
                </WebApplication>
            </Farm>
        xFarm.Save(Path.Combine(strDir, "farm.xml"))
        Return strDir
    End Function

    ''' <summary>Runs the built program in strDir on its farm.xml and returns the lines it printed.</summary>
    Public Function RunGarvoNor(strDir As String, ParamArray args() As String) As String()
        ' The working directory is strDir, so the program's relative report, XML, HTML and log
        ' files land there.
        Dim psi As New ProcessStartInfo("dotnet") With {.WorkingDirectory = strDir, .RedirectStandardOutput = True}
        psi.ArgumentList.Add(Path.Combine(AppContext.BaseDirectory, "GarvoNor.dll"))
        For Each strArg As String In args
            psi.ArgumentList.Add(strArg)
        Next
        ' Set only in the child's environment, so the test process's own variable is untouched.
        psi.Environment("SPFARM_FILE") = Path.Combine(strDir, "farm.xml")
        Using p As Process = Process.Start(psi)
            ' Output is read to the end before waiting, so a full pipe cannot stall the child.
            Dim strOut As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ' Splitting on both line endings and dropping empties removes blank lines from the
            ' result.
            Return strOut.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function

End Module
