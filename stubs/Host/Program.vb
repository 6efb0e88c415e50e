' The example host: plays the CAD host's part for the bridging rule, and no more. It reads a
' model file, inserts the joint (Query with the user's picks on the console, then CreateObjects)
' or opens a joint saved before (UpdateDrivenConstruction), prints what the rule shows and
' creates, opens the rule's pages with --pages, and writes the joint with --save FILE.
Imports System.Runtime.InteropServices
Imports AstSTEELAUTOMATIONLib
Imports DSCGEOMCOMLib

Module Program

    Private ReadOnly Texts As New DSCODBCCOMLib.OdbcUtils

    Function Main(args() As String) As Integer
        Dim files As List(Of String) = args.Where(Function(a) Not a.StartsWith("--")).ToList
        Dim saveIndex As Integer = Array.IndexOf(args, "--save")
        Dim saveFile As String = If(saveIndex >= 0, args(saveIndex + 1), Nothing)
        If saveFile IsNot Nothing Then files.Remove(saveFile)
        If files.Count = 0 Then
            Console.WriteLine("usage: Host.exe MODEL [JOINT] [--pages] [--save FILE]")
            Return 2
        End If

        Dim model As List(Of StraightBeam) = ReadModel(files(0))
        Dim joint As New Joint
        Dim rule As New GaldaVan.GaldaVan.GaldaVan
        rule.Joint = joint
        AddHandler joint.Updated, Sub() PrintCreated(joint)

        If files.Count > 1 Then
            OpenJoint(files(1), joint, model)
            joint.UpdateDrivenConstruction()
            rule.InField(joint.Data)
        Else
            Try
                rule.Query(New AstUI(Console.In, Console.Out, model))
            Catch ex As COMException
                Console.WriteLine("command aborted")
                Return 1
            End Try
            rule.CreateObjects()
            joint.SaveData(rule)
            PrintCreated(joint)
        End If

        If args.Contains("--pages") Then ShowPages(rule)
        If saveFile IsNot Nothing Then SaveJoint(saveFile, joint)
        Return 0
    End Function

    ''' <summary>One beam a line: handle, profile class, profile size, height, width, start x y z, end x y z, Z direction x y z.</summary>
    Private Function ReadModel(path As String) As List(Of StraightBeam)
        Dim model As New List(Of StraightBeam)
        For Each line As String In File.ReadAllLines(path)
            Dim f() As String = line.Split("#"c)(0).Split({" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
            If f.Length = 0 Then Continue For
            Dim n As Func(Of Integer, Double) = Function(i) Double.Parse(f(i), CultureInfo.InvariantCulture)
            Dim zDirection As New Vector3d With {.x = n(11), .y = n(12), .z = n(13)}
            model.Add(New StraightBeam(f(0), f(1), f(2), n(3), n(4), MakePoint(n(5), n(6), n(7)), MakePoint(n(8), n(9), n(10)), zDirection))
        Next
        Return model
    End Function

    Private Function MakePoint(x As Double, y As Double, z As Double) As IPoint3d
        Return New Point3d With {.x = x, .y = y, .z = z}
    End Function

    Private Sub PrintCreated(joint As Joint)
        Console.WriteLine("creation status: " & joint.CreationStatus)
        For Each o As IAstObject In joint.CreatedObjects
            If TypeOf o Is StraightBeam Then
                Dim b As StraightBeam = o
                Dim cuts As String = String.Join("", b.Shortenings.Select(Function(s) String.Format(CultureInfo.InvariantCulture, " shortened {0} {1:0.#}", If(s.BeamEnd = eBeamEnd.eSE_End, "start", "end"), s.Length)))
                Console.WriteLine("beam {0} role {1} section {2} {3} from {4} to {5} item {6}{7} colour {8}",
                                  b.JointTransfer.Id, b.Role, b.ProfileClass, b.ProfileSize, Show(b.StartPoint), Show(b.EndPoint), b.ItemNumber, cuts, b.Color.ColorIndex)
            ElseIf TypeOf o Is Hole Then
                Dim h As Hole = o
                Console.WriteLine(String.Format(CultureInfo.InvariantCulture, "hole {0} in {1} at {2} diameter {3} slot {4} pattern {5} x {6} spacing {7} x {8}",
                                                h.JointTransfer.Id, h.Beam.Handle, Show(h.Origin), h.Diameter, h.SlotLength, h.Nx, h.Ny, h.Dx, h.Dy))
            End If
        Next
    End Sub

    Private Function Show(p As IPoint3d) As String
        Return String.Format(CultureInfo.InvariantCulture, "({0:0.#} {1:0.#} {2:0.#})", p.x, p.y, p.z)
    End Function

    ''' <summary>The host's own joint file: the input objects' handles and the rule's saved items.</summary>
    Private Sub SaveJoint(path As String, joint As Joint)
        Dim root As New XElement("joint", New XAttribute("version", joint.Data.Version))
        For Each b As StraightBeam In joint.InputObjects
            root.Add(New XElement("input", New XAttribute("handle", b.Handle)))
        Next
        For Each item In joint.Data.Items
            root.Add(New XElement("item", New XAttribute("name", item.Key), New XAttribute("type", item.Value.GetType.FullName),
                                  Convert.ToString(item.Value, CultureInfo.InvariantCulture)))
        Next
        root.Save(path)
    End Sub

    Private Sub OpenJoint(path As String, joint As Joint, model As List(Of StraightBeam))
        Dim root As XElement = XElement.Load(path)
        Dim inputs As New AstObjectsArr
        For Each e As XElement In root.Elements("input")
            inputs.Add(model.First(Function(b) b.Handle = e.@handle))
        Next
        joint.InputObjects = inputs
        joint.Data = New Filer With {.Version = CInt(root.@version)}
        For Each e As XElement In root.Elements("item")
            joint.Data.writeItem(Convert.ChangeType(e.Value, Type.GetType(e.@type), CultureInfo.InvariantCulture), e.@name)
        Next
        joint.RuleClass = GetType(GaldaVan.GaldaVan.GaldaVan)
    End Sub

    ''' <summary>The rule's pages in one window, a tab each, each page taken by its window handle.</summary>
    Private Sub ShowPages(rule As IRule)
        Dim pages As New RulePageArray
        Dim sheet As New PropertySheetData
        rule.GetUserPages(pages, sheet)
        Dim window As New Form With {.Text = Texts.GetUPSString(sheet.SheetPrompt), .ClientSize = New Drawing.Size(780, 460)}
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        For Each page As RulePage In pages
            Dim tab As New TabPage(Texts.GetUPSString(page.title))
            Dim content As Form = DirectCast(Control.FromHandle(New IntPtr(page.hWnd)), Form)
            content.TopLevel = False
            content.Dock = DockStyle.Fill
            tab.Controls.Add(content)
            content.Show()
            tabs.TabPages.Add(tab)
        Next
        window.Controls.Add(tabs)
        AddHandler window.FormClosed, Sub() rule.FreeUserPages()
        Application.Run(window)
        PrintCreated(rule.Joint)
    End Sub

End Module
