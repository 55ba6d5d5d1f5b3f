' Appends the aspect and object sections of the machine report by reading the automation system's
' object model through COM. doCompare creates the system collection from a fixed class ID. It
' walks one marked structure subtree and writes own and inherited aspect counts per aspect
' category, then walks the object collection and probes standard and hotfix folders for each
' object. Every row goes through writeLine into the shared OutputText buffer, which writeHDD
' copies into txtInfo and hands to saveFile after calling this method at its end.
Imports System.IO
Imports System.Windows
Imports System.Environment
Imports System.Net.NetworkInformation
Imports System.Security.Principal
Imports System.Management
Imports Microsoft.Win32

Namespace Snapshot
Partial Class MainWindow

#Region "read ctrl.xml"

    ''' <summary>
    ''' If the COM system cannot be reached, this shows a message and returns before writing
    ''' anything. That early return also skips the last step, which makes Button1 visible.
    ''' </summary>
    Private Sub doCompare()
        Dim aspectListForId As Afw.Interop.ABBObjectAutomationInterfaces.ABBAspects
        Dim aspectCountOwn As Long
        Dim aspectCountInherited As Long

        Dim systems As Afw.Interop.ABBObjectAutomationInterfaces.ABBSystems
        Dim defaultSystem As Afw.Interop.ABBObjectAutomationInterfaces.ABBSystem
        Dim Objects As Afw.Interop.ABBObjectAutomationInterfaces.ABBObjects
        Dim structureCursor As Afw.Interop.ABBObjectAutomationInterfaces.ABBStructureCursor

        Dim x As Integer

        Dim standard As String

        Try
            Dim clsid As New Guid("e0e1031c-427d-4991-8201-ed978c2d4780")
            ' A failure while creating the object or reading the default system, its objects or
            ' its cursor ends up in the Catch below.
            systems = CType(Activator.CreateInstance(Type.GetTypeFromCLSID(clsid)), Afw.Interop.ABBObjectAutomationInterfaces.ABBSystems)

            defaultSystem = systems.DefaultSystem
            Objects = defaultSystem.Objects("")
            structureCursor = defaultSystem.StructureCursor
        Catch ex As System.Exception
            System.Windows.Forms.MessageBox.Show("Zugriff auf Ihr ctrl.xml bitte [Start] - [Systeminformationen] [Sourcen Suchpfad] [checken].")
            Return
        End Try

        Writeline("")
        Writeline("---")
        Writeline("aspect informations    ")

        ' CursorNext runs once after positioning and marking, and again at the end of every pass,
        ' so each pass reads the object the latest advance reached. The walk stops at the first
        ' object whose name is empty.
        structureCursor.SetCursor("scan.Structure.Anzeigegruppen.types", "ASPIC_CTRLXML")
        structureCursor.MarkSubtree()
        structureCursor.CursorNext()

        ' log engineering stuff
        Do Until structureCursor.Object.Name = ""
            If structureCursor.Object.ObjectType.Name = "AspectCategory" Then
                aspectListForId = defaultSystem.AspectCategories.Item(structureCursor.Object.id).Aspects

                ' The False call must come before the True call. For example, 5 own and 8 in
                ' total print as "  5  3".
                aspectListForId.IncludeInheritedAspects(False)
                aspectCountOwn = aspectListForId.Count

                aspectListForId.IncludeInheritedAspects(True)
                aspectCountInherited = aspectListForId.Count - aspectCountOwn

                ' Category names containing Device are tagged Custom and all others Eng. Both rows
                ' are otherwise identical: id, name padded to 60, then each count padded to 3.
                If structureCursor.Object.Name.Contains("Device") Then
                    Writeline(structureCursor.Object.id &
                              "  name: " & structureCursor.Object.Name _
                                               .PadRight(60) &
                              " aspect gesamt: " & aspectCountOwn.ToString.PadLeft(3) &
                              aspectCountInherited.ToString.PadLeft(3) &
                              "  Custom"
                              )
                Else
                    Writeline(structureCursor.Object.id &
                              "  name: " & structureCursor.Object.Name _
                                               .PadRight(60) &
                              " aspect gesamt: " & aspectCountOwn.ToString.PadLeft(3) &
                              aspectCountInherited.ToString.PadLeft(3) &
                              "  Eng       ")
                End If

            End If
            structureCursor.CursorNext()
        Loop

        ' log objects
        Writeline("")
        Writeline("teststand aspects    ")
        Writeline("---")

        ' This second pass covers the whole object collection, not the subtree. Nameless entries
        ' write nothing but still advance x.
        Do While x < Objects.Count
            If Not Objects.Item(x).Name = "" Then
                ' Both codes start as the word standard and keep it when no matching folder
                ' exists, which is what the legend calls folder not found.
                standard = "standard"
                Dim hotfix As String = "standard"

                ' The hotfix checks sit inside this test, so an object without a standard folder
                ' reports standard for both codes. Paths that start with a backslash resolve
                ' against the root of the current drive.
                If System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\standard") Then
                    ' In each chain the first existing subfolder wins: a folder holding both
                    ' System and Circuit\XDCRs gives 0, not 2.
                    If System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\standard\System") Then
                        standard = "0"
                    ElseIf System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\standard\Circuit\XDCRs") Then
                        standard = "2"
                    ElseIf System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\standard\Circuit\Square_Boxes") Then
                        standard = "Teststand.ctrl.xml_Error3_Negative Testwert keine Temp"
                    ElseIf System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\standard\Circuit\Dial_Gauges") Then
                        standard = "Teststand.ctrl.xml_Error4_HTL_Auswertung_"
                    End If
                    If System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\hotfix\System") Then
                        hotfix = "0"
                    ElseIf System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\hotfix\Circuit\XDCRs") Then
                        hotfix = "2"
                    ElseIf System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\hotfix\Circuit\Square_Boxes") Then
                        hotfix = "Teststand.ctrl.xml_Error3_Negative Testwert keine Temp"
                    ElseIf System.IO.Directory.Exists("\ABB\IndustrialIT\System 800xA\System/users/engineer01/" & Objects.Item(x).Name & "\hotfix\Circuit\Dial_Gauges") Then
                        hotfix = "Teststand.ctrl.xml_Error4_HTL_Auswertung_"
                    End If
                End If
                ' Progress lines go straight into txtInfo, not OutputText. writeHDD later replaces
                ' the whole box with OutputText, so they never reach the saved report.
                txtInfo.Text = txtInfo.Text & Environment.NewLine & Objects.Item(x).Name & " ..."
                System.Windows.Forms.Application.DoEvents()
                ' The row: the name padded to 60, then the
                ' standard-folder code, then the hotfix code.
                Writeline(Objects.Item(x).Name.PadRight(60) & standard & " " & hotfix)
            End If
            x = x + 1
        Loop

        Writeline("")
        Writeline("legend")
        Writeline("---")
        Writeline("standard = folder not found")
        Writeline("first value  = ctrl.xml folder")
        Writeline("second value = hotfix folder")
        Writeline("end of report")

        structureCursor = Nothing
        defaultSystem = Nothing
        systems = Nothing
        Objects = Nothing
        aspectListForId = Nothing
        ' Button1 calls saveFile, so showing it here allows another save once the report is
        ' complete.
        Button1.Visibility = Visibility.Visible
    End Sub
#End Region


End Class
End Namespace
