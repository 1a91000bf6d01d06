' Prepares a presentation drawing for recording and submission. It locks viewports, re-attaches
' and binds xrefs, fills title block attributes from a sheet of oxl, swaps signature attributes
' for bound signature drawings, and switches revision cloud layers. It then plots the current
' layout to PDF and moves or copies PDFs into dated submission folders. The COM methods work on a
' document passed in as a late-bound Object, while lock_Viewports, Zoom, revision_cloud_works and
' plot_pdf_final use the .NET API on the active document. The shared SET fields and the prefix
' lengths are filled only by read_project_settings, so that must run before any code reads them;
' Bindxref_Model and SetAttributeValue call it first.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Application = Autodesk.AutoCAD.ApplicationServices.Core.Application
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.PlottingServices
Imports System.Math
Imports Autodesk.AutoCAD
Imports AutoCAD
Imports CAD_Assist_Common_Library

Public Class Presentation_Dwg_Tasks
    ''' <summary>
    ''' Length of the configured title block name. LSet cuts block names to this many characters so
    ''' they can be compared with CARTname, which makes the match a prefix match.
    ''' </summary>
    Private Shared cartdigit As Integer
    Private Shared CARTname As String
    ''' <summary>
    ''' Length of the xref prefix. It is used in the same way as cartdigit, against xrefinitial,
    ''' when paper space xrefs are chosen for binding.
    ''' </summary>
    Private Shared XREFdigit As Integer
    Private Shared xrefinitial As String
    Private Shared SETTitleBName As String 'Title block name for Sheet Plotting 
    Private Shared SETXRefBName As String 'Xref prefix name 
    Private Shared SETSufPres As String 'Default PRESENTATION DRAWING Suffix
    Private Shared SETSufXRef As String
    ''' <summary>
    ''' Value written into every REVISION attribute by SetAttributeValue.
    ''' </summary>
    Private Shared SETWorkRev As String
    ''' <summary>
    ''' Prefix of the attribute tags that hold signature file names; LSet with its length picks
    ''' those tags.
    ''' </summary>
    Private Shared SETAttSign As String
    Private Shared SETStorageDate As String
    Private Shared SETProjectName As String
    ''' <summary>
    ''' Compared with the literal "Yes"; only then does Bindxref_Model detach the block named DRAFT.
    ''' </summary>
    Private Shared SETAttachDraft As String
    Private Shared SETTemplatefilename As String
    Private Shared SETZeroZ As String
    Private Shared SETTexttoText As String
    Private Shared SETHatchtoHatch As String
    Private Shared SETDimtoDim As String
    Private Shared SETColorbyLayer As String
    ''' <summary>
    ''' Compared with the literal "Yes"; only then are the prefixed xrefs on paper space layouts
    ''' bound as well.
    ''' </summary>
    Private Shared SETBindLayBlock As String
    Private Shared SETCheck0Layer As String
    Private Shared SETRevCloudControl As String

    ''' <summary>
    ''' Moves each Viewport entity returned by SelectAll onto the Defpoints layer and locks it, so
    ''' its display can no longer be panned or zoomed by accident.
    ''' </summary>
    Public Shared Sub lock_Viewports()
        Dim AcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim AcDb As Database = AcDoc.Database
        Dim AcEd As Editor = AcDoc.Editor
        Dim psr As PromptSelectionResult

        ' SelectAll gathers entities without a user pick. A drawing without entities gives no
        ' selection, and so no viewport to lock.
        psr = AcEd.SelectAll()
        If psr.Status <> PromptStatus.OK Then Exit Sub
        ' Database writes from outside a command context need the document lock, and it is held
        ' until the transaction has committed.
        Using loc As DocumentLock = AcDoc.LockDocument
            Using TR As Transaction = AcDb.TransactionManager.StartTransaction()
                For Each id As ObjectId In psr.Value.GetObjectIds
                    Dim ent As Entity = TR.GetObject(id, OpenMode.ForRead)
                    ' The full runtime type name is compared as a string, so only objects whose
                    ' exact class is Viewport are changed.
                    If ent.GetType().ToString() = "Autodesk.AutoCAD.DatabaseServices.Viewport" Then
                        ' Only viewports are opened for write, also on a locked layer.
                        Dim vp As Viewport = TR.GetObject(id, OpenMode.ForWrite, False, True)
                        ' Defpoints is a layer AutoCAD never plots, so the viewport borders stay
                        ' out of the PDF.
                        vp.Layer = "Defpoints"
                        vp.Locked = True
                    End If
                Next
                ' Without the commit, disposing the transaction rolls back the layer and lock
                ' changes.
                TR.Commit()
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Replaces the xref block named xref_to_be_attached in LASTREVDoc with a fresh attachment of
    ''' the file workdir_original &amp; name &amp; ".dwg". For example, "WORK\" and "XR1" give
    ''' "WORK\XR1.dwg", so workdir_original must end with a path separator. The xref goes into model
    ''' space at the origin, at scale 1 and rotation 0, as an attachment rather than an overlay, and
    ''' on layer 0.
    ''' </summary>
    Public Shared Sub Attach_Main_Xref_while_record(ByRef LASTREVDoc As Object, ByVal workdir_original As String, ByVal xref_to_be_attached As String)
        Dim acInsPt(2) As Double
        Dim RefBlock As AcadExternalReference
        Dim rb_file_name_fullpath_internal As String
        Dim rb_name_internal As String
        Dim Layername As String = "0"

        Try
            acInsPt(0) = 0
            acInsPt(1) = 0
            acInsPt(2) = 0

            rb_file_name_fullpath_internal = workdir_original
            rb_name_internal = xref_to_be_attached

            ' Detaching first removes the old definition and its references, so the attach that
            ' follows can create a definition with the same name. If no block has that name, Item
            ' throws, the outer Catch shows the message and nothing is attached.
            LASTREVDoc.Blocks.Item(rb_name_internal).Detach()
            rb_file_name_fullpath_internal = rb_file_name_fullpath_internal & rb_name_internal & ".dwg"

            LASTREVDoc.ActiveSpace = AcActiveSpace.acModelSpace
            ' The arguments are path, block name, insertion point, X, Y and Z scale of 1, rotation
            ' 0 and overlay False.
            RefBlock = LASTREVDoc.ModelSpace.AttachExternalReference(rb_file_name_fullpath_internal, rb_name_internal, acInsPt, (1), 1, 1, 0, False)
            ' If the layer cannot be set, the error is swallowed and the xref keeps the layer it
            ' was created on.
            Try
                RefBlock.Layer = Layername
            Catch
            End Try
        Catch
            ' Err.Description holds the message of the exception that was just caught.
            MsgBox("Error encounterd while recording the Drawing." & vbNewLine & Err.Description, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
        End Try

    End Sub


    ''' <summary>
    ''' Reloads every model space xref from workdir_original and binds it. If enabled, it also binds
    ''' paper space xrefs with the configured prefix and detaches DRAFT. It then purges, switches to
    ''' paper space, zooms to extents and writes revision into the REVISION attribute of each title
    ''' block on every paper space layout. Each step depends on the one before: binding needs the
    ''' reloaded definitions, and purging cleans up what binding and detaching leave unused.
    ''' </summary>
    Public Shared Sub Bindxref_Model(ByRef LASTREVDoc As Object, ByVal workdir_original As String, ByVal revision As String)
        read_project_settings()
        Dim Ent As AcadEntity
        Dim obj_xrefblock As AcadExternalReference
        Dim xrefname As String
        Dim blockname_trunc As String
        Dim layout As AcadLayout
        Dim blockname As String
        Dim BlkRef As AcadBlockReference
        Dim Atts As Object
        Dim Att As AcadAttributeReference
        Dim AttTag As String

        'Updating the Block Name: If the only thing changed in the Xref is the Block Name, we need to update the block name in this Block
        ' --> MAIN XREF
        For Each layout In LASTREVDoc.Layouts
            If layout.Name = "Model" Then
                For Each Ent In layout.Block
                    If TypeOf Ent Is AcadExternalReference Then
                        obj_xrefblock = Ent
                        xrefname = obj_xrefblock.Name
                        ' Re-attaching makes the definition current from workdir_original before
                        ' the binding pass below.
                        Attach_Main_Xref_while_record(LASTREVDoc, workdir_original, xrefname) 'Re-Attaching Main XREF
                    End If
                Next Ent
            End If
        Next layout
        ' --> REFERENCE XREF (IF IT EXISTS)
        For Each layout In LASTREVDoc.Layouts
            If layout.Name = "Model" Then
                For Each Ent In layout.Block
                    If TypeOf Ent Is AcadExternalReference Then
                        obj_xrefblock = Ent
                        ' Bind(False) binds like an insert, merging the xref's named objects
                        ' without the name$0$ prefix.
                        LASTREVDoc.Blocks.Item(obj_xrefblock.Name).Bind(False)
                    End If
                Next Ent
            End If
        Next layout

        If SETBindLayBlock = "Yes" Then
            For Each layout In LASTREVDoc.Layouts
                If layout.Name <> "Model" Then
                    For Each Ent In layout.Block
                        If TypeOf Ent Is AcadExternalReference Then
                            obj_xrefblock = Ent
                            blockname = obj_xrefblock.Name
                            ' LSet returns the first XREFdigit characters, padded with spaces when
                            ' the name is shorter. With prefix "XR-", "XR-PLAN" becomes "XR-" and
                            ' matches, while "XR" becomes "XR " and does not.
                            blockname_trunc = LSet(blockname, XREFdigit)
                            If blockname_trunc = xrefinitial Then
                                LASTREVDoc.Blocks.Item(obj_xrefblock.Name).Bind(False)
                            End If
                        End If
                    Next Ent
                End If
            Next layout
        End If

        'Detaching RVT DRAFT if exists
        If SETAttachDraft = "Yes" Then
            Try
                ' Item throws when there is no DRAFT block, and the empty Catch makes that case
                ' harmless.
                LASTREVDoc.Blocks.Item("DRAFT").Detach()
            Catch
            End Try
        End If

        ' One purge only removes items that are unreferenced at that moment. Each further pass can
        ' remove items that the previous pass freed, such as layers used only by purged blocks.
        LASTREVDoc.PurgeAll()
        LASTREVDoc.PurgeAll()
        LASTREVDoc.PurgeAll()
        LASTREVDoc.PurgeAll()

        ' ZoomExtents reads the MdiActiveDocument. When that is this drawing, TileMode is now off
        ' and Zoom takes the paper space branch.
        LASTREVDoc.ActiveSpace = AcActiveSpace.acPaperSpace

        'ZOOM EXTENT BEFORE SETTING MAIN LAYOUTS
        ZoomExtents()

        'Basically we use this to set the attribute values from a layout. In this case only Revision Number. Other things remain unchanged.
        For Each layout In LASTREVDoc.Layouts
            If layout.Name <> "Model" Then
                For Each Ent In layout.Block
                    If TypeOf Ent Is AcadBlockReference Then
                        BlkRef = Ent
                        ' Title blocks are found by name prefix, with the same LSet cut as for
                        ' xrefs, but using cartdigit and CARTname.
                        blockname_trunc = LSet(BlkRef.Name, cartdigit)
                        If blockname_trunc = CARTname Then
                            ' GetAttributes returns a COM array, so its own LBound and UBound give
                            ' the range.
                            Atts = BlkRef.GetAttributes
                            'LOOP THROUGH ATTRIBUTES'
                            For i = LBound(Atts) To UBound(Atts)
                                Att = Atts(i)
                                AttTag = Att.TagString
                                ' Tag comparison is case-sensitive, and only the REVISION tag is
                                ' changed here.
                                If AttTag = "REVISION" Then
                                    Att.TextString = revision
                                End If
                            Next i
                        End If
                    End If
                Next Ent
            End If
        Next layout
    End Sub

    ''' <summary>
    ''' All-zero corners tell Zoom to use the drawing extents, a zero center means no center was
    ''' given, and a factor of 1 keeps the window at the size of the extents.
    ''' </summary>
    Public Shared Sub ZoomExtents()
        Zoom(New Point3d(), New Point3d(), New Point3d(), 1.0)
    End Sub

    ''' <summary>
    ''' Sets the active document's current view to a window. The window is either pMin to pMax, or
    ''' the current view size around pCenter when pCenter is not the origin. When both corners are
    ''' the origin, they are replaced by the extents that fit the current space. The box is moved
    ''' into display coordinates and widened to the view's aspect ratio, and the size is then scaled
    ''' by dFactor; a dFactor of 0 keeps the current size and only recenters.
    ''' </summary>
    Public Shared Sub Zoom(pMin As Point3d, pMax As Point3d, pCenter As Point3d, dFactor As Double)
        Dim AcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim AcDb As Database = AcDoc.Database

        ' CVPORT 1 means paper space itself is current rather than a floating viewport.
        Dim iVport As Integer = System.Convert.ToInt32(Application.GetSystemVariable("CVPORT"))

        If AcDb.TileMode = True Then
            If pMin.Equals(New Point3d()) And pMax.Equals(New Point3d()) Then
                pMin = AcDb.Extmin
                pMax = AcDb.Extmax
            End If
        Else
            ' In a layout with paper space current, paper space extents are used. Inside a
            ' floating viewport, model extents are used instead, since that viewport shows model
            ' space.
            If iVport = 1 Then
                If pMin.Equals(New Point3d()) And pMax.Equals(New Point3d()) Then
                    pMin = AcDb.Pextmin
                    pMax = AcDb.Pextmax
                End If
            Else
                If pMin.Equals(New Point3d()) And pMax.Equals(New Point3d()) Then
                    pMin = AcDb.Extmin
                    pMax = AcDb.Extmax
                End If
            End If
        End If

        Using TR As Transaction = AcDb.TransactionManager.StartTransaction()
            Using view As ViewTableRecord = AcDoc.Editor.GetCurrentView()
                Dim extents As Extents3d
                Dim matWCS2DCS As Matrix3d

                ' These three products build the display-to-world transform: the plane of the view
                ' direction, shifted to the target and turned by the negative view twist. It is
                ' inverted further down to carry world points into display coordinates.
                matWCS2DCS = Matrix3d.PlaneToWorld(view.ViewDirection)
                matWCS2DCS = Matrix3d.Displacement(view.Target - Point3d.Origin) * matWCS2DCS
                matWCS2DCS = Matrix3d.Rotation(-view.ViewTwist, view.ViewDirection, view.Target) * matWCS2DCS

                If pCenter.DistanceTo(Point3d.Origin) <> 0 Then
                    pMin = New Point3d(pCenter.X - (view.Width / 2), pCenter.Y - (view.Height / 2), 0)
                    pMax = New Point3d((view.Width / 2) + pCenter.X, (view.Height / 2) + pCenter.Y, 0)
                End If

                ' A temporary Line's Bounds gives an axis-aligned box whatever the order of the
                ' corners. For example, corners (10,5) and (2,8) give the box (2,5) to (10,8).
                Using ln As Line = New Line(pMin, pMax)
                    extents = New Extents3d(ln.Bounds.Value.MinPoint, ln.Bounds.Value.MaxPoint)

                End Using

                Dim dViewRatio As Double
                dViewRatio = (view.Width / view.Height)
                matWCS2DCS = matWCS2DCS.Inverse()
                ' After this transform, widths and heights are measured along the screen axes
                ' rather than world axes.
                extents.TransformBy(matWCS2DCS)

                Dim width As Double
                Dim height As Double
                Dim center As Point2d

                If pCenter.DistanceTo(Point3d.Origin) <> 0 Then
                    width = view.Width
                    height = view.Height

                    ' A center is converted into display coordinates only when dFactor is 0;
                    ' otherwise it is used as given.
                    If dFactor = 0 Then
                        pCenter = pCenter.TransformBy(matWCS2DCS)
                    End If

                    center = New Point2d(pCenter.X, pCenter.Y)
                Else
                    ' Without a center, the window is the transformed box, centered on its
                    ' midpoint.
                    width = (extents.MaxPoint.X - extents.MinPoint.X)
                    height = (extents.MaxPoint.Y - extents.MinPoint.Y)

                    center = New Point2d(((extents.MaxPoint.X + extents.MinPoint.X) * (0.5)), ((extents.MaxPoint.Y + extents.MinPoint.Y) * (0.5)))
                End If

                ' Height grows when the box is wider than the view's shape allows, so the whole
                ' width fits. For example, a view ratio of 1.6 and a box 100 wide by 40 tall gives
                ' 100 > 64, so height becomes 62.5.
                If width > (height * dViewRatio) Then height = width / dViewRatio

                ' With dFactor 0, the view keeps its current size and only the center moves.
                If dFactor <> 0 Then
                    view.Height = height * dFactor
                    view.Width = width * dFactor
                End If

                view.CenterPoint = center

                AcDoc.Editor.SetCurrentView(view)
            End Using

            TR.Commit()
        End Using
    End Sub


    ''' <summary>
    ''' Copies the saved settings into the shared fields and derives the prefix lengths from them.
    ''' For example, a title block name of "TB_A3" gives cartdigit 5. A setting that is Nothing has
    ''' Len 0.
    ''' </summary>
    Public Shared Sub read_project_settings()
        SETProjectName = My.Settings.SETProjectName
        SETTitleBName = My.Settings.SETTitleBName
        SETXRefBName = My.Settings.SETXRefBName
        SETSufPres = My.Settings.SETSufPres
        SETSufXRef = My.Settings.SETSufXRef
        SETWorkRev = My.Settings.SETWorkRev
        SETAttSign = My.Settings.SETAttSign
        SETStorageDate = My.Settings.SETStorageDate
        SETAttachDraft = My.Settings.SETAttachDraft
        SETBindLayBlock = My.Settings.SETBindLayBlock
        SETRevCloudControl = My.Settings.SETRevCloudControl
        SETTemplatefilename = My.Settings.SETTemplatefilename
        SETTexttoText = My.Settings.SETTexttoText
        SETHatchtoHatch = My.Settings.SETHatchtoHatch
        SETDimtoDim = My.Settings.SETDimtoDim
        SETColorbyLayer = My.Settings.SETColorbyLayer
        SETCheck0Layer = My.Settings.SETCheck0Layer

        cartdigit = Len(SETTitleBName)
        CARTname = SETTitleBName
        XREFdigit = Len(SETXRefBName)
        xrefinitial = SETXRefBName

    End Sub
    ''' <summary>
    ''' Fills title block attributes from sheet job_support_tab of oxl. Row 1 from column B
    ''' rightward gives the tags, and row SNo gives their values. Signature block references named
    ''' after the signature tags are then deleted and the drawing is purged. Next, for each
    ''' signature tag with a value, SIGNATURES\&lt;value&gt;.dwg under supportfilepath is attached
    ''' at that attribute's position, bound and renamed to the tag, and the attribute is cleared.
    ''' Renaming to the tag lets the deletion step find these blocks on a later run.
    ''' </summary>
    Public Shared Sub SetAttributeValue(ByRef AcadDoc As Object, ByRef oxl As Object, job_support_tab As String, SNo As Integer, supportfilepath As String)
        read_project_settings()
        Dim BlkRef As AcadBlockReference
        Dim j As Integer
        Dim qnttotal As Integer
        Dim i As Integer
        Dim k As Integer
        Dim pathcartouche As String
        Dim headername As String
        ' Indexes 1 to 100 hold one column each; index 0 of OLDNAME and NEWNAME stays unused.
        Dim OLDNAME(100) As String
        Dim NEWNAME(100) As String
        Dim nmesign(100) As String
        Dim layout As Object
        Dim cname As String
        Dim sign As String

        ' i = 1 reads column i + 1, so column A of the sheet is never read as a tag.
        i = 1
        headername = oxl.Sheets(job_support_tab).Cells(1, i + 1).Value

        ' The loop stops at the first empty header cell. An empty B1 gives qnttotal 0, so no tag
        ' is mapped.
        Do Until headername = ""
            OLDNAME(i) = headername
            NEWNAME(i) = oxl.Sheets(job_support_tab).Cells(SNo, i + 1).Value
            i = i + 1
            headername = oxl.Sheets(job_support_tab).Cells(1, i + 1).Value
        Loop

        ' For example, headers in B, C and D leave i at 4, so qnttotal is 3.
        qnttotal = i - 1

        Dim Atts As Object
        Dim etichetta As AcadAttributeReference
        Dim Ent As AcadEntity
        Dim blockname_trunc As String

        'Setting attribute values from the support file
        For Each layout In AcadDoc.Layouts
            If layout.Name <> "Model" Then
                For Each Ent In layout.Block
                    If TypeOf Ent Is AcadBlockReference Then
                        BlkRef = Ent
                        blockname_trunc = LSet(BlkRef.Name, cartdigit)
                        If blockname_trunc = CARTname Then
                            Atts = BlkRef.GetAttributes()
                            For k = LBound(Atts) To UBound(Atts)
                                etichetta = Atts(k)
                                cname = etichetta.TagString
                                For i = 1 To qnttotal
                                    If cname = OLDNAME(i) Then
                                        ' In VB, a String equal to Nothing also matches "", so an
                                        ' empty cell clears the attribute.
                                        If NEWNAME(i) = Nothing Then
                                            etichetta.TextString = ""
                                        Else
                                            etichetta.TextString = NEWNAME(i)
                                        End If
                                    End If
                                Next i
                                ' This runs after the column loop, so REVISION always ends as
                                ' SETWorkRev, even when the sheet has a REVISION column.
                                If etichetta.TagString = "REVISION" Then
                                    etichetta.TextString = SETWorkRev
                                End If
                            Next k
                        End If
                    End If
                Next Ent
            End If
        Next layout

        'Getting attribute name
        'GETTING SIGNS ATTRIBUTE NAME READY TO DELETE SIGNS
        j = 0

        For Each layout In AcadDoc.Layouts
            If layout.Name <> "Model" Then
                For Each Ent In layout.Block
                    If TypeOf Ent Is AcadBlockReference Then
                        BlkRef = Ent
                        blockname_trunc = LSet(BlkRef.Name, cartdigit)
                        If blockname_trunc = CARTname Then
                            Atts = BlkRef.GetAttributes()
                            For k = LBound(Atts) To UBound(Atts)
                                etichetta = Atts(k)
                                sign = etichetta.TagString
                                If LSet(sign, Len(SETAttSign)) = SETAttSign Then
                                    ' Past index 100, the array grows by one slot for each new
                                    ' tag.
                                    If j > UBound(nmesign) Then ReDim Preserve nmesign(j)
                                    nmesign(j) = etichetta.TagString
                                    j += 1
                                End If
                            Next k
                        End If
                    End If
                Next Ent
            End If
        Next layout

        Dim maxsigns As Integer
        ' With no signature tags, maxsigns is -1 and the deletion loop below never runs.
        maxsigns = j - 1

        Dim signname As String
        j = 0

        ' Deletes every block reference on paper space layouts whose block name equals a collected
        ' tag.
        Do Until j > maxsigns
            For Each layout In AcadDoc.Layouts
                If layout.Name <> "Model" Then
                    For Each Ent In layout.Block
                        If TypeOf Ent Is AcadBlockReference Then
                            BlkRef = Ent
                            signname = BlkRef.Name
                            If signname = nmesign(j) Then
                                Try
                                    BlkRef.Delete()
                                Catch
                                    MsgBox("Unable to delete the Sign block" & signname, MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                                End Try
                            End If
                        End If
                    Next Ent
                End If
            Next layout
            j = j + 1
        Loop

        ' Purging removes the now unreferenced signature definitions, so that the tag names are
        ' free again for the renames below.
        AcadDoc.PurgeAll()

        For Each layout In AcadDoc.Layouts
            If layout.Name <> "Model" Then
                For Each Ent In layout.Block
                    If TypeOf Ent Is AcadBlockReference Then
                        BlkRef = Ent
                        blockname_trunc = LSet(BlkRef.Name, cartdigit)
                        If blockname_trunc = CARTname Then
                            Atts = BlkRef.GetAttributes
                            'LOOP THROUGH ATTRIBUTES'
                            For k = LBound(Atts) To UBound(Atts)
                                etichetta = Atts(k)
                                cname = etichetta.TagString
                                ' Only signature tags with text are handled. The text is the
                                ' signature file name without .dwg, so "S" and "K1" give
                                ' "S\SIGNATURES\K1.dwg".
                                If LSet(cname, Len(SETAttSign)) = SETAttSign And etichetta.TextString <> "" Then
                                    pathcartouche = supportfilepath & "\SIGNATURES\" & etichetta.TextString & ".dwg"
                                    AcadDoc.ActiveSpace = AcActiveSpace.acPaperSpace
                                    Dim RefBlock As AcadExternalReference
                                    Dim Risposta As Integer = 0

                                    If Not My.Computer.FileSystem.FileExists(pathcartouche) Then
                                        MsgBox("Signature for " & etichetta.TagString & " : " & etichetta.TextString & " not available. Please check.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
                                    Else
                                        Try
                                            ' Attached in paper space at the attribute's insertion
                                            ' point, at scale 1 and rotation 0, under the tag as
                                            ' its name.
                                            RefBlock = AcadDoc.PaperSpace.AttachExternalReference(pathcartouche, cname, etichetta.InsertionPoint, (1), 1, 1, (0), False)
                                            Risposta = 1

                                            ' Risposta is 1 here only when the attach did not
                                            ' throw.
                                            If Risposta = 1 Then
                                                ' Binding turns the xref into an ordinary block, and
                                                ' the rename gives it the tag name that the deletion
                                                ' step searches for.
                                                AcadDoc.Blocks.Item(RefBlock.Name).Bind(False)
                                                AcadDoc.Blocks.Item(RefBlock.Name).Name = cname
                                            End If
                                        Catch
                                            MsgBox("Unable to attach Signature for " & etichetta.TagString & " : " & etichetta.TextString, MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
                                        End Try
                                    End If

                                    'Clearing the field contents
                                    etichetta.TextString = ""

                                End If
                            Next k
                        End If
                    End If
                Next Ent
            End If
        Next layout

        ' Removes definitions left unreferenced by the binds and renames.
        AcadDoc.PurgeAll()

    End Sub
    ''' <summary>
    ''' Builds projectdir\1. Client Submission or projectdir\2. Internal Submission, then the
    ''' optional sub and sub-sub folders, then a dated folder "yyyymmdd_" &amp; G of row SNo. The
    ''' path ends with a backslash. It is used only when all three header cells E1, F1 and G1 equal
    ''' the tag constants of Cad_Assistor; then submission_folder_entry is True. A partial match
    ''' shows a message, no match stays silent, and in both cases the flag is False and
    ''' final_submission_directory is left unchanged.
    ''' </summary>
    Public Shared Sub find_submission_folder_path(ByVal publish_pdf_internal As Boolean, ByVal projectdir As String, ByRef submission_folder_entry As Boolean, ByRef final_submission_directory As String, ByVal oXl As Object, ByVal job_support_tab As String, ByVal SNo As Integer)
        Dim current_year As Integer = Year(Today)
        Dim current_month As Integer = Month(Today)
        Dim current_day As Integer = DateAndTime.Day(Today)
        ' Month and day are zero-padded, so the name always has eight digits in year-month-day
        ' order; month 3 becomes "03".
        Dim folder_date_name As String = CStr(current_year) & (If(current_month < 10, "0", "")) & CStr(current_month) & (If(current_day < 10, "0", "")) & CStr(current_day)
        Dim INTERNAL_Submission_folder As String = projectdir & "\2. " & "Internal Submission"
        Dim CLIENT_SUBMISSION_folder As String = projectdir & "\1. " & "Client Submission"
        Dim submission_folder_name As String = folder_date_name
        Dim submission_target_folder As String

        If publish_pdf_internal Then
            submission_target_folder = INTERNAL_Submission_folder
        Else
            submission_target_folder = CLIENT_SUBMISSION_folder
        End If

        'DETECTING IF THE SUBMISSION_FOLDER EXISTS
        Dim final_submission_path As String = ""

        'Getting Support File name
        Dim support_sheet_name As String = job_support_tab 'Support file name
        Dim support_row As Integer = SNo
        Dim dated_folder As String

        Dim SUBMISSIONS_SUB As String = CStr(oXl.Sheets(support_sheet_name).Cells(1, 5).Value)
        Dim SUBMISSIONS_SUBSUB As String = CStr(oXl.Sheets(support_sheet_name).Cells(1, 6).Value)
        Dim SUBMISSION_FOLDERNAME As String = CStr(oXl.Sheets(support_sheet_name).Cells(1, 7).Value)

        'Finding Folders and Directory, so that the PDFs can be copied'
        If String.Compare(SUBMISSIONS_SUB, Cad_Assist.Cad_Assistor.SUB_FOLDER_tag) = 0 And String.Compare(SUBMISSIONS_SUBSUB, Cad_Assist.Cad_Assistor.SUB_SUBFOLDER_tag) = 0 And String.Compare(SUBMISSION_FOLDERNAME, Cad_Assist.Cad_Assistor.submission_folder_name_tag) = 0 Then

            Dim SUBMISSION_SUB As String = CStr(oXl.Sheets(support_sheet_name).Cells(support_row, 5).Value)
            Dim SUBMISSION_SUBSUB As String = CStr(oXl.Sheets(support_sheet_name).Cells(support_row, 6).Value)

            dated_folder = submission_folder_name & "_" & oXl.Sheets(support_sheet_name).Cells(support_row, 7).Value
            submission_folder_entry = True

            'Final Submission Path for Client or Internal Submission
            If SUBMISSION_SUB = "" Then
                final_submission_path = submission_target_folder & "\" & SUBMISSION_SUBSUB & "\" & dated_folder & "\"
            ElseIf SUBMISSION_SUBSUB = "" Then
                final_submission_path = submission_target_folder & "\" & SUBMISSION_SUB & "\" & dated_folder & "\"
            Else
                final_submission_path = submission_target_folder & "\" & SUBMISSION_SUB & "\" & SUBMISSION_SUBSUB & "\" & dated_folder & "\"
            End If

            final_submission_directory = final_submission_path

        ElseIf String.Compare(SUBMISSIONS_SUB, Cad_Assist.Cad_Assistor.SUB_FOLDER_tag) = 0 Or String.Compare(SUBMISSIONS_SUBSUB, Cad_Assist.Cad_Assistor.SUB_SUBFOLDER_tag) = 0 Or String.Compare(SUBMISSION_FOLDERNAME, Cad_Assist.Cad_Assistor.submission_folder_name_tag) = 0 Then
            MsgBox("PDF Submission entries in Support file seems to be corrupted. Please check.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            submission_folder_entry = False

            Exit Sub
        Else
            submission_folder_entry = False

            Exit Sub
        End If
    End Sub


    ''' <summary>
    ''' Moves pdf_to_copy into submission_directory, creating the folder if needed. The file name is
    ''' joined directly to submission_directory, so the directory must end with a separator. An
    ''' existing target gives a message and no move; a missing source does nothing.
    ''' </summary>
    Public Shared Sub Move_pdfs_to_Internal_submission_folders(submission_directory As String, pdf_to_copy As String)
        Dim pdf_to_copy_to As String
        Dim pdf_name As String

        IO.Directory.CreateDirectory(submission_directory)
        pdf_name = System.IO.Path.GetFileName(pdf_to_copy) 'Getting the PDF name
        pdf_to_copy_to = submission_directory & pdf_name 'This is the final directory with file name

        ' Dir returns "" when nothing matches the path.
        If FileSystem.Dir(pdf_to_copy_to) = "" Then
            If System.IO.File.Exists(pdf_to_copy) Then
                IO.File.Move(pdf_to_copy, pdf_to_copy_to)

                MsgBox("PDF succesfully submitted in """ & submission_directory, MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)

            End If
        Else
            MsgBox("A PDF named """ & pdf_name & """ already exists in """ & submission_directory & """. Please Check manually. Continuing with rest of the process.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
        End If

    End Sub


    ''' <summary>
    ''' Copies a PDF from DATABASEdir into submission_directory. Dir returns only the file name of
    ''' the first match for checkfile, so DATABASEdir must be that file's folder and end with a
    ''' separator. The SETStorageDate parameter hides the shared field of the same name.
    ''' mult_recording equal to "True" suppresses the success message.
    ''' </summary>
    Public Shared Sub Copy_pdfs_to_Client_submission_folders(submission_directory As String, DATABASEdir As String, checkfile As String, SETStorageDate As String, mult_recording As String)
        Dim pdf_to_copy As String
        Dim pdfcheck As String

        pdf_to_copy = FileSystem.Dir(checkfile) 'Name of the PDF to be copied
        IO.Directory.CreateDirectory(submission_directory)
        If pdf_to_copy <> "" Then 'IF FILE EXISTS
            If SETStorageDate = "Yes" Then
                ' Drops the last four characters and appends ".pdf", so "X.PDF" becomes "X.pdf";
                ' names without an extension lose their last four characters.
                pdfcheck = submission_directory & Strings.LSet(pdf_to_copy, Len(pdf_to_copy) - 4) & ".pdf"
            Else
                pdfcheck = submission_directory & pdf_to_copy
            End If
            ' Nothing is copied over an existing file of the target name; a message is shown
            ' instead.
            If FileSystem.Dir(pdfcheck) = "" Then 'IF THE PDF DOES NOT EXIST IN TARGET SUBMISSIION FOLDER
                If System.IO.File.Exists(DATABASEdir & pdf_to_copy) Then
                    IO.File.Copy(DATABASEdir & pdf_to_copy, pdfcheck)
                    If Not mult_recording = "True" Then
                        MsgBox(" Dwg recorded as well as PDF submitted in """ & submission_directory, MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)
                    End If
                End If
            Else
                MsgBox("A PDF with same name already exists in """ & submission_directory & """ as in ""LASTREV"" folder. Please Check manually. Continuing with rest of the process.", MsgBoxStyle.Critical, CA_Common_Functions.CADAssist_name)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Turns off every layer of the active document whose name starts with "RevCloud", ignoring
    ''' case, then turns on only "RevCloud" &amp; revision; revision "B" gives "RevCloudB". AcadDoc
    ''' is used only for the file name in the message.
    ''' </summary>
    Public Shared Sub revision_cloud_works(AcadDoc As Object, ByVal revision As String)
        Dim AcDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim AcDb As Database = AcDoc.Database

        Dim searchPrefix As String = "RevCloud"
        Dim revClLayer As String = searchPrefix & revision
        Dim ThawFound As Boolean = False

        Using AcTr As Transaction = AcDb.TransactionManager.StartTransaction()
            Dim acLyrTbl As LayerTable = DirectCast(DirectCast(AcTr.GetObject(AcDb.LayerTableId, OpenMode.ForWrite), SymbolTable), LayerTable)
            For Each id As ObjectId In acLyrTbl
                Dim acLyrTblRec As LayerTableRecord = DirectCast(DirectCast(AcTr.GetObject(id, OpenMode.ForWrite), SymbolTableRecord), LayerTableRecord)

                ' The matching layer also carries the prefix, so it is first turned off here and
                ' then turned back on by the check below in the same pass; that order must stay.
                If acLyrTblRec.Name.StartsWith(searchPrefix, StringComparison.OrdinalIgnoreCase) Then
                    If Not acLyrTblRec.IsOff Then
                        acLyrTblRec.IsOff = True
                    End If
                End If

                If acLyrTblRec.Name.Equals(revClLayer, StringComparison.OrdinalIgnoreCase) Then
                    If acLyrTblRec.IsOff Then
                        acLyrTblRec.IsOff = False
                    End If
                    ThawFound = True
                End If
            Next
            AcTr.Commit()
        End Using

        ' A missing layer is only reported; the process continues.
        If Not ThawFound Then
            Dim Dwgname As String = System.IO.Path.GetFileName(AcadDoc.Name) 'Getting the drawing name
            MsgBox("""" & Dwgname & """ does not contain current Revision Cloud Layer: " & revClLayer & vbLf & "However, still proceeding with the process.", MsgBoxStyle.Information, CA_Common_Functions.CADAssist_name)

        End If

    End Sub

    ''' <summary>
    ''' Plots the current layout of the active drawing to a PDF beside the DWG, using DWG TO PDF.pc3
    ''' with the paper size and plot style from the settings. internal_pdf_name receives the PDF
    ''' path before plotting. filled_dwg becomes True only when no exception leaves the Try, even
    ''' when nothing was plotted because another plot was running.
    ''' </summary>
    Public Shared Sub plot_pdf_final(ByRef internal_pdf_name As String, ByRef filled_dwg As Boolean)

        Dim bacgroundplot_old_val = Application.GetSystemVariable("BACKGROUNDPLOT")
        ' With background plotting off, the plot finishes before this method returns, so the PDF
        ' exists for the following move or copy. The previous value is restored at the end, also
        ' when the plot fails.
        Application.SetSystemVariable("BACKGROUNDPLOT", 0)
        Try
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim plSets As DBDictionary
        Dim ctbname As String = My.Settings.Plot_CTBFile
        Dim papersize As String = My.Settings.Plot_PaperSize
        Dim pc3name = "DWG TO PDF.pc3"
        ' Every ".dwg" in the path is replaced, ignoring case, so "a.dwg" gives "a.pdf".
        Dim pdfname As String = Replace(acDoc.Name, ".dwg", ".pdf", 1, -1, CompareMethod.Text) 'full path and name of PDF to be created.

        'Detect already existing PDF in SPOOLER folder
        While My.Computer.FileSystem.FileExists(pdfname)
            pdfname = Replace(pdfname, ".pdf", "_New.pdf")
        End While

        internal_pdf_name = pdfname

        Using acDoc.LockDocument
            Using tr = acCurDb.TransactionManager.StartTransaction()
                plSets = tr.GetObject(acCurDb.PlotSettingsDictionaryId, OpenMode.ForRead)
                Dim style_dict As DBDictionary = DirectCast(tr.GetObject(acCurDb.VisualStyleDictionaryId, OpenMode.ForRead), DBDictionary)
                Dim acPlSet As PlotSettings
                Dim plotSetVal As PlotSettingsValidator

                Dim newPageSetup As Boolean = False

                'Add new page setup if does not exist
                Dim tempLayoutMan As LayoutManager = LayoutManager.Current
                Dim tempLayout As Layout
                tempLayout = DirectCast(tr.GetObject(tempLayoutMan.GetLayoutId(tempLayoutMan.CurrentLayout), OpenMode.ForRead), Layout)

                ' The named page setup is created once per drawing by copying the current layout,
                ' and it is reused on later runs.
                If Not plSets.Contains(CA_Common_Functions.CADAssist_name & " Page Setup") Then
                    newPageSetup = True
                    acPlSet = New PlotSettings(tempLayout.ModelType)
                    acPlSet.CopyFrom(tempLayout)

                    acPlSet.PlotSettingsName = CA_Common_Functions.CADAssist_name & " Page Setup"
                    acPlSet.AddToPlotSettingsDictionary(acCurDb)
                    tr.AddNewlyCreatedDBObject(acPlSet, True)
                Else
                    acPlSet = tr.GetObject(plSets.GetAt(CA_Common_Functions.CADAssist_name & " Page Setup"), OpenMode.ForWrite)
                End If

                plotSetVal = PlotSettingsValidator.Current
                Try
                    ' Any AutoCAD runtime error skips the rest of these settings and shows its
                    ' message. The transaction still commits, and plotting goes on with what was
                    ' applied.
                    plotSetVal.SetPlotConfigurationName(acPlSet, pc3name, papersize)
                    '
                    plotSetVal.SetPlotType(acPlSet, Autodesk.AutoCAD.DatabaseServices.PlotType.Extents)
                    '
                    'Plot Offset
                    plotSetVal.SetPlotCentered(acPlSet, True)
                    plotSetVal.SetPlotOrigin(acPlSet, New Point2d(0.0, 0.0))
                    '
                    'Plot Scale
                    plotSetVal.SetUseStandardScale(acPlSet, True)
                    plotSetVal.SetStdScaleType(acPlSet, StdScaleType.ScaleToFit)  'scaletofit
                    plotSetVal.SetPlotPaperUnits(acPlSet, PlotPaperUnit.Millimeters) 'mm according drawing unity
                    acPlSet.ScaleLineweights = My.Settings.Plot_Set_ScaleLineweights
                    acPlSet.ShowPlotStyles = True

                    'Spariamo i valori nelle liste ( colore pens - plotsyles - ecc...)
                    plotSetVal.RefreshLists(acPlSet)
                    '

                    'Options
                    acPlSet.ShadePlot = PlotSettingsShadePlotType.AsDisplayed
                    acPlSet.ShadePlotResLevel = ShadePlotResLevel.Normal
                    acPlSet.PrintLineweights = My.Settings.Plot_Set_PlotObjectLineweights
                    acPlSet.PlotTransparency = My.Settings.Plot_Set_PlotTransparency
                    acPlSet.PlotPlotStyles = True
                    acPlSet.DrawViewportsFirst = True
                    plotSetVal.SetPlotRotation(acPlSet, PlotRotation.Degrees090)

                    ' True means color-dependent plot styles, so the configured CTB is used; named
                    ' style drawings get acad.stb.
                    If acCurDb.PlotStyleMode = True Then
                        plotSetVal.SetCurrentStyleSheet(acPlSet, ctbname)
                    Else
                        plotSetVal.SetCurrentStyleSheet(acPlSet, "acad.stb") 'ctb color dependent stampa i plot rispettando i colori
                    End If

                    plotSetVal.SetZoomToPaperOnUpdate(acPlSet, True)

                    ' Copying the page setup into the layout makes the layout itself carry these
                    ' settings for the override below.
                    tempLayout.UpgradeOpen()
                    tempLayout.CopyFrom(acPlSet)
                Catch ex As Autodesk.AutoCAD.Runtime.Exception
                    MsgBox((ex.Message))
                End Try

                tr.Commit()
                If newPageSetup Then acPlSet.Dispose()


                ' ... then, to continue from here...
                Using acPlInfo As New PlotInfo()
                    acPlInfo.Layout = tempLayout.ObjectId

                    Using acPlSetOverride As New PlotSettings(tempLayout.ModelType)
                        acPlSetOverride.CopyFrom(tempLayout)

                        Dim acPlSetValUpd As PlotSettingsValidator = PlotSettingsValidator.Current

                        acPlSetValUpd.SetPlotType(acPlSetOverride, Autodesk.AutoCAD.DatabaseServices.PlotType.Extents)
                        acPlSetValUpd.SetUseStandardScale(acPlSetOverride, True)
                        acPlSetValUpd.SetStdScaleType(acPlSetOverride, StdScaleType.ScaleToFit)
                        acPlSetValUpd.SetPlotCentered(acPlSetOverride, True)
                        acPlSetValUpd.SetPlotConfigurationName(acPlSetOverride, pc3name, papersize)

                        acPlInfo.OverrideSettings = acPlSetOverride
                        Using acPlInfoVal As New PlotInfoValidator()
                            ' MatchEnabled lets the validator substitute the closest media when
                            ' the paper size is not exact.
                            acPlInfoVal.MediaMatchingPolicy = MatchingPolicy.MatchEnabled

                            acPlInfoVal.Validate(acPlInfo)
                            ' Nothing is plotted while another plot is in progress.
                            If Autodesk.AutoCAD.PlottingServices.PlotFactory.ProcessPlotState = ProcessPlotState.NotPlotting Then
                                Using acPlEng As PlotEngine = PlotFactory.CreatePublishEngine()

                                    Using acPlProgDlg As New PlotProgressDialog(False, 1, True)
                                        Using acPlProgDlg
                                            ' Set the plot progress range
                                            acPlProgDlg.set_PlotMsgString(PlotMessageIndex.DialogTitle, "Plot Progress")
                                            acPlProgDlg.set_PlotMsgString(PlotMessageIndex.CancelJobButtonMessage, "Cancel Job")
                                            acPlProgDlg.set_PlotMsgString(PlotMessageIndex.CancelSheetButtonMessage, "Cancel Sheet")
                                            acPlProgDlg.set_PlotMsgString(PlotMessageIndex.SheetSetProgressCaption, "Sheet Set Progress")
                                            acPlProgDlg.set_PlotMsgString(PlotMessageIndex.SheetProgressCaption, "Sheet Progress")
                                            acPlProgDlg.LowerPlotProgressRange = 0
                                            acPlProgDlg.UpperPlotProgressRange = 100
                                            acPlProgDlg.PlotProgressPos = 0
                                            ' Display and enable the cancel button
                                            acPlProgDlg.OnBeginPlot()
                                            acPlProgDlg.IsVisible = True
                                            ' Start to plot the layouts
                                            acPlEng.BeginPlot(acPlProgDlg, Nothing)
                                            ' Define the plot output
                                            acPlEng.BeginDocument(acPlInfo, acDoc.Name, Nothing, 1, True, pdfname)
                                            ' Display information about the current plot
                                            acPlProgDlg.set_PlotMsgString(PlotMessageIndex.Status, "Plotting: " & acDoc.Name & "-" & tempLayout.LayoutName)
                                            ' Set the sheet progress range
                                            acPlProgDlg.OnBeginSheet()
                                            acPlProgDlg.LowerSheetProgressRange = 0
                                            acPlProgDlg.UpperSheetProgressRange = 100
                                            acPlProgDlg.SheetProgressPos = 0
                                            ' Plot the first sheet/layout
                                            Using acPlPageInfo As New PlotPageInfo()
                                                ' True marks this page as the last, so one sheet is
                                                ' produced.
                                                acPlEng.BeginPage(acPlPageInfo, acPlInfo, True, Nothing)
                                            End Using

                                            acPlEng.BeginGenerateGraphics(Nothing)
                                            acPlEng.EndGenerateGraphics(Nothing)
                                            acPlEng.EndPage(Nothing)

                                            acPlProgDlg.SheetProgressPos = 100
                                            acPlProgDlg.OnEndSheet()
                                            ' Finish plotting the document
                                            acPlEng.EndDocument(Nothing)
                                            ' Finish the plot
                                            acPlProgDlg.PlotProgressPos = 100
                                            acPlProgDlg.OnEndPlot()
                                            acPlEng.EndPlot(Nothing)
                                        End Using

                                    End Using

                                End Using
                            End If
                        End Using
                    End Using
                End Using
            End Using
        End Using
        Finally
            ' Runs also when plotting throws, so the user's BACKGROUNDPLOT value survives.
            Application.SetSystemVariable("BACKGROUNDPLOT", bacgroundplot_old_val)
        End Try

        filled_dwg = True

    End Sub

End Class
