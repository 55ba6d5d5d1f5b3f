' Builds a plain-text snapshot of the machine and offers to save it beside the executable. The
' constructor hooks assembly resolution, shows the window and runs writeHDD. writeHDD writes the
' network, OS, disk and file-version sections, calls doCompare for the object-model sections,
' copies the buffer into txtInfo and calls saveFile. All sections go through writeLine, which only
' appends to OutputText, so the text box gets the report in one piece at the end. writeLineDetail
' locates each listed file by probing fixed folders, and AssemblyResolve supplies missing
' dependencies from an assysttmp folder.
Imports System.IO
Imports System.Windows
Imports System.Diagnostics
Imports System.Environment
Imports System.Management
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports System.Reflection
Imports Microsoft.Win32

Namespace Snapshot
Partial Public Class MainWindow
    ''' <summary>
    ''' This is the report buffer. It starts as Nothing, which VB concatenation treats as empty, and
    ''' it only ever grows.
    ''' </summary>
    Private OutputText As String
    Private sAppLoc As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).Replace("file:\", "")

    Public Sub New()
        ' The handler is registered before InitializeComponent and before any report code, so an
        ' assembly the runtime cannot find while the window loads or while doCompare runs reaches
        ' AssemblyResolve.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf AssemblyResolve

        InitializeComponent()

        ' The whole report runs inside the constructor on the UI thread. Showing the window and
        ' pumping messages first lets it paint before the long work starts.
        Show()
        System.Windows.Forms.Application.DoEvents()

        Me.writeHDD()
    End Sub

    ''' <summary>
    ''' Sections are written in a fixed order into one buffer. doCompare has to come after the file
    ''' table because it appends to the same buffer. txtInfo is filled only after doCompare returns,
    ''' so saveFile reads the complete report.
    ''' </summary>
    Private Sub writeHDD()
        Dim diskSearcher As System.Management.ManagementObjectSearcher
        Dim objItem As System.Management.ManagementObject

        Dim tmpMac As String = ""
        Dim strMajor As String
        Dim strMinor As String

        Dim nic As System.Net.NetworkInformation.NetworkInterface = Nothing

        Me.writeLine("---")
        Me.writeLine("---")
        Me.writeLine("---")
        Me.writeLine("---")
        Me.writeLine("---")
        Me.writeLine("---")
        Me.writeLine("---")
        Me.writeLine("---")

        'rem --- write nic information
        Me.writeLine("---")
        Me.writeLine("net information")
        Me.writeLine("---")
        Me.writeLine(String.Concat("machinename          ", Environment.MachineName))
        Me.writeLine("")

        For Each nic In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            tmpMac = nic.GetPhysicalAddress().ToString
            ' Interfaces with no hardware address, such as loopback, give an empty string and are
            ' left out.
            If Not tmpMac = "" Then
                Me.writeLine(String.Concat("MAC                  ", tmpMac))
                Me.writeLine(String.Concat("Name                 ", nic.Name))
                Me.writeLine(String.Concat("Description          ", nic.Description))
                Me.writeLine("")
            End If
        Next
        nic = Nothing

        Dim osFullName As String
        Dim strInfo As String
        strInfo = Nothing
        osFullName = My.Computer.Info.OSFullName
        ' This guards the Contains tests below. The raw OSFullName written a few lines down needs
        ' no guard, because concatenation in writeLine treats Nothing as empty.
        If osFullName Is Nothing Then
            osFullName = ""
        End If
        ' The version parts are stored as strings through implicit conversion, and strMajor >= 6
        ' converts back to a number. The tests then run in order: 6.2 with 64 in the OS name
        ' writes PartitionInfoWin7, and 6.0 writes PartitionInfoWin10. Any other version with
        ' major 6 or more lists disks, and anything lower writes the unsupported line. For
        ' example, 6.1 misses the first three tests and lists disks.
        strMajor = System.Environment.OSVersion.Version.Major
        strMinor = System.Environment.OSVersion.Version.Minor

        'rem --- write OS
        Me.writeLine("")
        Me.writeLine(My.Computer.Info.OSFullName)
        Me.writeLine(My.Computer.Info.OSVersion)
        Me.writeLine(System.Environment.OSVersion.ServicePack)
        Me.writeLine(String.Concat(".Net -Version        ", System.Environment.Version.ToString))

        'rem --- write HDD volume
        If strMajor.ToString = "6" And strMinor.ToString = "2" And osFullName.Contains("64") Then
            Me.writeLine("PartitionInfoWin7")
        ElseIf strMajor.ToString = "6" And strMinor.ToString = "2" And osFullName.Contains("64") Then
            Me.writeLine("PartitionInfoWin7")
        ElseIf strMajor.ToString = "6" And strMinor.ToString = "0" Then
            Me.writeLine("PartitionInfoWin10")
        ElseIf strMajor >= 6 Then
            ' Queries every logical disk through WMI and writes only its Name property, such as
            ' C:.
            diskSearcher = New System.Management.ManagementObjectSearcher("root\CIMV2", "select * from Win32_LogicalDisk")
            For Each objItem In diskSearcher.Get()
                Me.writeLine(CStr(objItem("Name")))
            Next objItem
        Else
            Me.writeLine("win server 2008 / winXP Is Not supported")
        End If

        'rem --- write empty line AND file information
        Me.writeLine("")
        Me.writeLine("")
        ' The widths 60, 20 and 20 match the padding in writeLineDetail, so its rows line up under
        ' this header.
        Me.writeLine(String.Concat("Dateiname".PadRight(60), "GeondatumAm".PadRight(20), "GeondatumUm".PadRight(20)))
        Me.writeLine(String.Concat("------------------------------------------------------------".PadRight(60), "--------------------".PadRight(20), "--------------------".PadRight(20)))
        ' Each name is looked up on its own. A file found nowhere still gets a row with its name
        ' and blank columns.
        writeLineDetail("Aut.Service.exe")
        writeLineDetail("Aut.Dcom.exe")
        writeLineDetail("Aut.Enterprise.exe")
        writeLineDetail("Afw.Info.dll")
        writeLineDetail("Afw.Base.dll")
        writeLineDetail("Afw.Framework.dll")
        writeLineDetail("Afw.Interop.ABBObjectAutomationInterfaces.dll")
        writeLineDetail("Afw.Interop.ABBWorkplace2Interfaces.dll")
        writeLineDetail("Foxboro.TriStation.Configuration.dll")
        writeLineDetail("Foxboro.TriStation.TriCore.dll")
        writeLineDetail("SyncProject.exe")
        writeLineDetail("DesktopCommander.exe")
        writeLineDetail("SystemConfigurator.exe")
        writeLineDetail("ClientOperatorPrintClip.exe")
        writeLineDetail("FileSystemExplorerAddIn.Win32.dll")
        writeLineDetail("KeyParameterExportAddIn.dll")
        writeLineDetail("SoeFilterAddIn.dll")
        writeLineDetail("PhdInProcClientWrapper.dll")
        writeLineDetail("PELRONOAddin.dll")

        ' doCompare appends its sections to OutputText. The assignment after it overwrites the
        ' progress lines doCompare wrote directly into txtInfo.
        doCompare()
        txtInfo.Text = OutputText
        Me.saveFile()
    End Sub

    ''' <summary>
    ''' Asks before saving in both cases and only words the prompt by whether the file exists.
    ''' Answering No leaves boolSave at its default False, and nothing is written.
    ''' </summary>
    Private Sub saveFile()
        Dim boolSave As Boolean

        If File.Exists(sAppLoc & "\assysttmp.txt") Then
            If MessageBox.Show(sAppLoc & "\assysttmp.txt" & NewLine & " exists. Overwrite existing file?", "Save", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                boolSave = True
            End If
        Else
            If MessageBox.Show(vbCrLf & NewLine & sAppLoc & "\assysttmp.txt" & vbCrLf & vbCrLf & vbCrLf & " should be saved?", "Save", MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
                boolSave = True
            End If
        End If

        If boolSave = True Then
            ' The True argument opens the file for appending: an existing file keeps its content
            ' with this report added at the end, and a missing file is created.
            Dim sw As StreamWriter = New StreamWriter(sAppLoc & "\assysttmp.txt", True)      ' false = file wird überschrieben
            ' Writes the text box contents, which writeHDD set to OutputText just before calling
            ' saveFile. A later save through Button1 writes whatever the box holds at that moment.
            sw.WriteLine(txtInfo.Text)
            sw.Close()
            sw.Dispose()
            sw = Nothing
        End If
    End Sub

    ''' <summary>
    ''' This is the single sink for the whole report, including doCompare's rows. It adds msg and a
    ''' line break to OutputText and never touches the text box.
    ''' </summary>
    Private Sub writeLine(ByVal msg As String)
        OutputText = OutputText & msg & Environment.NewLine
    End Sub

    ''' <summary>
    ''' Writes one table row for a file name. It searches a fixed list of folders, then reads the
    ''' last-write date and the Win32 file version from the first match.
    ''' </summary>
    Private Sub writeLineDetail(ByVal msg As String)
        Dim myFileVersion As String
        Dim strFileVersion As String
        Dim tDateModified As String
        ' Each fallback is tried only if the previous path does not exist, so the first folder
        ' holding the file wins. Paths without a drive letter resolve against the root of the
        ' current drive.
        Dim tpath As String = String.Concat("\ABB\IndustrialIT\System 800xA\Bin\", msg)
        Dim msg2 As String

        'rem --- check if directory exists
        If Not (File.Exists(tpath)) Then                                                                                    ' \ABB\Bin
            tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\SDS\bin\", msg)
            If Not (File.Exists(tpath)) Then                                                                                ' \ABB\System\SDS\Bin
                tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\Engineering\Workplace\Addins\ClientOperatorPrintClip\", msg)
                If Not (File.Exists(tpath)) Then                                                                            ' \ABB\Engineering\Workplace\Addins\ClientOperatorPrintClip\
                    tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\ACS\Bin\", msg)
                    If Not (File.Exists(tpath)) Then                                                                        ' \ABB\ACS\Bin
                        tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\Engineering\Bin\", msg)
                        If Not (File.Exists(tpath)) Then                                                                    ' \ABB\Engineering\Bin
                            tpath = String.Concat("\ABB\IndustrialIT\System 800xA\CompatiblePackageScanner\", msg)
                            If Not (File.Exists(tpath)) Then                                                                ' \ABB\CompatiblePackageScanner
                                tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\Engineering\Bin\", msg)
                                If Not (File.Exists(tpath)) Then                                                            ' \ABB\Engineering\Bin
                                    tpath = String.Concat("\ABB\IndustrialIT\System 800xA\ExtendedFieldbusConfiguration\", msg)
                                    If Not (File.Exists(tpath)) Then                                                        ' \ABB\ExtendedFieldbusConfiguration
                                        tpath = String.Concat("\ABB\IndustrialIT\System 800xA\FieldbusConfiguration\", msg)
                                        If Not (File.Exists(tpath)) Then                                                    ' \ABB\FieldbusConfiguration
                                            tpath = String.Concat("\ABB\IndustrialIT\System 800xA\ResourceSlotManager\", msg)
                                            If Not (File.Exists(tpath)) Then                                                ' \ABB\ResourceSlotManager
                                                tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\Engineering\Workplace\", msg)
                                                If Not (File.Exists(tpath)) Then                                            ' \ABB\Engineering\Workplace
                                                    tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\ClientOperatorPrintClip\", msg)
                                                    If Not (File.Exists(tpath)) Then                                        ' \ABB\System\ClientOperatorPrintClip\
                                                        tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\Engineering\Workplace\Addins\FileSystemExplorer\Addin\", msg)
                                                        If Not (File.Exists(tpath)) Then                                    ' \ABB\Engineering\Workplace\Addins\FileSystemExplorer\Addin
                                                            tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\Engineering\Workplace\Addins\KeyParameterExport\", msg)
                                                            If Not (File.Exists(tpath)) Then                                ' \ABB\Engineering\Workplace\Addins\KeyParameterExport
                                                                tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\Engineering\Workplace\Addins\SoeFilter\", msg)
                                                                If Not (File.Exists(tpath)) Then                            ' \ABB\SoeFilter
                                                                    tpath = String.Concat("\ABB\IndustrialIT\System 800xA\System\Engineering\Workplace\Addins\PELRONOCompatibilityChecker\", msg)
                                                                    If Not (File.Exists(tpath)) Then                        ' \ABB\Engineering\Workplace\Addins\PELRONOCompatibilityChecker
                                                                        ' After the fixed folders comes an assysttmp folder
                                                                        ' beside the executable. The last two candidates sit
                                                                        ' under the 32-bit program files directory, first as
                                                                        ' reported and then with a space inserted before
                                                                        ' (x86).
                                                                        tpath = String.Concat(sAppLoc, "\assysttmp\", msg)
                                                                        If Not (File.Exists(tpath)) Then                    ' \assysttmp
                                                                            If Not (File.Exists(tpath)) Then
                                                                                ' On 32-bit Windows the variable is unset, and
                                                                                ' String.Concat treats the missing value as empty,
                                                                                ' leaving a path relative to the current drive root.
                                                                                tpath = String.Concat(System.Environment.GetEnvironmentVariable("ProgramFiles(x86)"), "\ABB\IndustrialIT\System 800xA\System\Engine\PhdHistorian\", msg)
                                                                                If Not (File.Exists(tpath)) Then            ' \ABB\PhdHistorian
                                                                                    ' Replace inserts a space before "(x86)", e.g.
                                                                                    ' "C:\Program Files(x86)" becomes "C:\Program Files
                                                                                    ' (x86)". An unset variable (32-bit Windows) counts as "".
                                                                                    tpath = String.Concat((System.Environment.GetEnvironmentVariable("ProgramFiles(x86)") & "").Replace("(x86)", " (x86)"), "\ABB\IndustrialIT\System 800xA\System\Engine\PhdHistorian\", msg)
                                                                                    If Not (File.Exists(tpath)) Then        ' \ABB\PhdHistorian
                                                                                        ' A blank path marks the file as not found, and the
                                                                                        ' date step below tests for it explicitly.
                                                                                        tpath = ""
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        msg2 = msg.PadRight(60)

        Try
            If tpath = "" Then
                tDateModified = ""
            Else
                ' The / in the format is replaced by the current culture's date separator, so the
                ' output follows the machine's regional settings. A file whose date cannot be read
                ' leaves the column blank through the Catch.
                tDateModified = File.GetLastWriteTime(tpath).ToString("dd/MM/yyyy")
            End If
        Catch ex As Exception
            tDateModified = ""
        End Try

        Try
            myFileVersion = AssemblyName.GetAssemblyName(tpath).Version.ToString
        Catch ex As Exception
            myFileVersion = ""
        End Try

        Dim fv As FileVersionInfo
        Try
            ' FileVersionInfo reads the Win32 version resource, so it also works for native files.
            ' An empty path throws and leaves the column blank, as does a file without a version.
            fv = FileVersionInfo.GetVersionInfo(tpath)
            strFileVersion = fv.FileVersion & ""
        Catch ex As Exception
            strFileVersion = ""
        End Try

        Me.writeLine(String.Concat(msg2, tDateModified.PadRight(20), strFileVersion.PadRight(20)))
    End Sub

    ''' <summary>
    ''' Lets the user save again later, since the automatic prompt runs only once, at the end of
    ''' writeHDD.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Button1.Click
        saveFile()
    End Sub

    ''' <summary>
    ''' The runtime calls this when it cannot locate an assembly. Returning Nothing lets the load
    ''' fail as it would without the hook, and any exception inside is swallowed with the same
    ''' result.
    ''' </summary>
    Private Function AssemblyResolve(ByVal sender As Object, ByVal args As ResolveEventArgs) As Assembly
        Try
            ' Clean the name
            Dim name As String = args.Name
            Dim dependencyName As String = name.Split(","c)(0)

            ' Any name starting with System is left to the runtime and never searched here.
            If dependencyName.StartsWith("System") Then
                ' Let .NET deal with these
                Return Nothing
            End If

            ' Try finding the file in a number of locations
            Dim programRoot As String = Environment.GetEnvironmentVariable("ProgramFiles(x86)") & "\IndustrialIT\OPC\"
            Dim localRoot As String = programRoot
            localRoot = localRoot.Replace("(x86)", " (x86)")

            ' The copy with the extra space before (x86) is tried first and the unmodified path
            ' second. The first candidate file that exists is loaded from its exact path.
            Dim locations() As String = New String() {localRoot, programRoot}
            For Each location As String In locations
                Dim dependencyLocation As String = location & "\assysttmp\" & dependencyName & ".dll"

                If File.Exists(dependencyLocation) Then
                    Return Assembly.LoadFrom(dependencyLocation)
                End If
            Next
        Catch
        End Try

        Return Nothing
    End Function

End Class

End Namespace
