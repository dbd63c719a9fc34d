' Implements AutoCAD commands that move entities onto another layer while recording, as XData,
' their handle and the layer they came from, and that later move them back. PXC_HO selects
' entities, registers the application name, writes the XData and reassigns the layer. PXC_UH asks
' for a keyword and dispatches to RestoreAllObjects, RestoreObjects or CleanDrawing. The restore
' routines parse that XData and call resetLayer for each entity, which moves it back and clears
' the XData. Shared helpers create and probe layers, unlock layers for the duration of an edit,
' and force layer and system-variable state through layerStatsCheck before any selection is made.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.EditorInput


Public Class HideEntities
    ''' <summary>
    ''' Shared across every call in the session. It stays Nothing until Restore first runs, is then
    ''' seeded with bfl, and afterwards holds the last keyword entered, which becomes the default at
    ''' the next prompt.
    ''' </summary>
    Private Shared lastRestoreOption As String
    <CommandMethodAttribute("PXC_HO")>
    Public Shared Sub HideObjects() ' This method can have any name
        Try
            ' These checks run before anything else. An exception from any of them skips the rest
            ' of the command and reaches the outer catch, which reports it through Message.
            Features.AppTime()
            Apps.CheckFile1()
            Apps.CheckDeveloperId()
            Apps.CheckProductCode()
            Apps.CheckLicense()

            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

            ' CreateLayer returns the id of an existing layer unchanged, and otherwise adds bel as
            ' a frozen layer. layerStatsCheck then forces layer state before the user is asked to
            ' pick anything.
            CreateLayer(bel, HostApplicationServices.WorkingDatabase)
            layerStatsCheck()

            ' Create a TypedValue array to define the filter criteria
            Dim acTypValAr(4) As TypedValue
            ' Four operator entries surround a single layer-name test on ber. Their values and
            ' their order in the array decide how that layer test combines with the rest of the
            ' selection, so reordering the entries changes which entities can be picked.
            acTypValAr(0) = New TypedValue(DxfCode.Operator, ben)
            acTypValAr(1) = New TypedValue(DxfCode.Operator, bep)
            acTypValAr(2) = New TypedValue(DxfCode.LayerName, ber)
            acTypValAr(3) = New TypedValue(DxfCode.Operator, bet)
            acTypValAr(4) = New TypedValue(DxfCode.Operator, bev)

            Dim acSelFtr As SelectionFilter = New SelectionFilter(acTypValAr)
            Dim acSSPrompt As PromptSelectionOptions = New PromptSelectionOptions()
            ' Duplicates are rejected so each entity is processed once. Objects on locked layers
            ' are still accepted, because the loop unlocks each layer itself and relocks it
            ' afterwards.
            acSSPrompt.AllowDuplicates = False
            acSSPrompt.RejectObjectsOnLockedLayers = False
            acSSPrompt.MessageForAdding = bex


            Dim prSelRes As PromptSelectionResult = ed.GetSelection(acSSPrompt, acSelFtr)

            If prSelRes.Status = PromptStatus.OK Then

                ' Count is taken before the loop and reported unchanged, because the loop has no
                ' path that skips an entity.
                Dim Count As Integer = prSelRes.Value.Count

                Dim SSObjs() As ObjectId = prSelRes.Value.GetObjectIds

                ' TM.GetObject inside the loop joins the transaction started here, so all layer
                ' and XData edits are committed together.
                Dim TM As Autodesk.AutoCAD.DatabaseServices.TransactionManager = _
                        Application.DocumentManager.MdiActiveDocument.Database. _
                            TransactionManager

                Dim transaction As Transaction = TM.StartTransaction()

                Try
                    ' For each entity, the lock state of its layer is read and cleared before the
                    ' entity is opened for write.
                    For Each id As ObjectId In SSObjs

                        ' Open the entity for read
                        Dim obj As Entity = CType(TM.GetObject(id, OpenMode.ForRead, True), Entity)

                        ' lock entities detection
                        Dim KeepLock As Boolean = layerIsLocked(obj.Layer)
                        ' layerIsLocked unlocks the layer when it is locked and returns True, so
                        ' UpgradeOpen below succeeds. The original layer name is kept so that same
                        ' layer can be relocked after the move.
                        Dim Layer As String = obj.Layer

                        ' After the upgrade, the application name is registered and the XData is
                        ' built while obj.Layer still holds the original layer. Its order is app
                        ' name bfb, the entity's handle as hex text, then the original layer, and
                        ' the restore routines read it in that order.
                        obj.UpgradeOpen()

                        ' Helper func to ensure that our app is listed in the
                        ' RegAppTable
                        regApp(bez)

                        ' Create the XData Values for the Entity to be blanked
                        Dim acRBEntity As ResultBuffer = New ResultBuffer( _
                            New TypedValue(DxfCode.ExtendedDataRegAppName, bfb), _
                            New TypedValue(DxfCode.ExtendedDataAsciiString, _
                            obj.Handle.ToString), _
                                New TypedValue(DxfCode.ExtendedDataAsciiString, obj.Layer))

                        ' Move object to the hidden layer
                        obj.Layer = bfd

                        ' Change the Xdata on all the entities to be hide
                        obj.XData = acRBEntity
                        acRBEntity.Dispose()

                        ' lock back
                        If KeepLock = True Then
                            ' This relocks only the layer that layerIsLocked actually unlocked, by
                            ' running a command line built from bff, bfh and the saved name. The
                            ' trailing empty string ends the command.
                            CommandLine.Command(bff, bfh, Layer, "")
                        End If
                    Next
                Finally
                    ' Commit sits in Finally, so entities changed before an exception are still
                    ' committed. The exception then reaches the outer catch.
                    transaction.Commit()
                    transaction.Dispose()
                End Try

                ' The last argument supplies the plural suffix: a Count of 1 gives an empty string
                ' and a Count of 3 gives "s".
                ed.WriteMessage(bfj, Count, If(Count = 1, "", "s"))

            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Restore is a keyword prompt whose default is the keyword chosen on the previous call. The
    ''' result is compared with bfv, bfx and bfz to choose the routine, and a keyword equal to none
    ''' of them does nothing.
    ''' </summary>
    <CommandMethodAttribute("PXC_UH")>
    Public Sub Restore()
        Try
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

            ' On the first call there is no previous answer, so the default falls back to bfl.
            If lastRestoreOption Is Nothing Then lastRestoreOption = bfl
            Dim kwd As New PromptKeywordOptions("")
            kwd.Keywords.Add(bfn)
            kwd.Keywords.Add(bfp)
            kwd.Keywords.Add(bfr)
            kwd.Keywords.Default = lastRestoreOption
            kwd.Message = bft

            Dim kRes As PromptResult = ed.GetKeywords(kwd)

            If kRes.Status = PromptStatus.OK Then
                ' The answer is stored before dispatch, so it becomes the next default even when
                ' the chosen routine fails.
                lastRestoreOption = kRes.StringResult
                If lastRestoreOption = bfv Then
                    RestoreAllObjects()
                End If
                If lastRestoreOption = bfx Then
                    RestoreObjects()
                End If
                If lastRestoreOption = bfz Then
                    CleanDrawing()
                End If
            ElseIf kRes.Status = PromptStatus.Cancel Then
                Return
            Else
                ' Any status other than OK or Cancel is printed after bgb by its enum name.
                ed.WriteMessage(bgb + kRes.Status.ToString())
            End If

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ' ****************** RESTORE ALL THE HIDE OBJECTS
    Public Shared Sub RestoreAllObjects()

        ' Restores every entity on layer bgl without prompting. It returns early when layer bgd is
        ' missing or blankedObjectExist finds nothing. Otherwise it selects all of bgl, reads each
        ' entity's XData for bgp to recover the saved layer, and hands the entity to resetLayer.
        Try

            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor


            ' Check if layer exist
            Dim LayerExist As String = checkLayerExist(bgd, HostApplicationServices.WorkingDatabase)

            ' checkLayerExist returns the name when the layer exists and Nothing otherwise, so
            ' Nothing here means the layer is absent.
            If LayerExist Is Nothing Then
                ed.WriteMessage(bgf)
                Return
            End If

            ' ##################### Check for blanked objects #####################
            Dim blankedCount As Integer = blankedObjectExist(bgh)

            ' blankedObjectExist returns how many entities its layer holds. Passing bgh decides
            ' whether it also prints that count, since it prints unless the argument equals bkf.
            If blankedCount = 0 Then
                ed.WriteMessage(bgj)
                Return
            End If

            ' set the filter
            Dim acTypValAr(0) As TypedValue
            acTypValAr(0) = New TypedValue(DxfCode.LayerName, bgl)
            Dim acSelFtr As SelectionFilter = New SelectionFilter(acTypValAr)

            ' request for objects, do not ask to select any object
            Dim acSSPrompt As PromptSelectionResult = ed.SelectAll(acSelFtr)

            ' An Error status prints bgn and stops. Statuses other than Error and OK fall through
            ' and do nothing.
            If acSSPrompt.Status = PromptStatus.Error Then
                ed.WriteMessage(bgn)
                Return
            ElseIf acSSPrompt.Status = PromptStatus.OK Then

                ' check layer
                layerStatsCheck()

                ' objects selected, so perform command
                Dim Count As Integer = 0
                ' Count starts at the selection size and drops for each entity without XData and
                ' each saved layer that no longer exists. For example, 10 selected, 2 without
                ' XData and 1 with a missing layer reports 7 restored.
                Dim BlankedError As Integer = 0
                Dim XdataError As Integer = 0

                Count = acSSPrompt.Value.Count

                Dim tr As Transaction = _
                    acDoc.TransactionManager.StartTransaction()

                Using tr
                    Dim ent As Entity
                    For Each id As ObjectId In acSSPrompt.Value.GetObjectIds
                        ' Open the entity for write.
                        ent = tr.GetObject(id, OpenMode.ForWrite)

                        ' get the object's extended data for the application, if it exists
                        Dim acXdataEnt As ResultBuffer = ent.GetXDataForApplication(bgp)
                        ' An entity without XData for bgp is left where it is and counted in
                        ' BlankedError.
                        If acXdataEnt Is Nothing Then
                            Count = Count - 1
                            BlankedError = BlankedError + 1
                            ed.WriteMessage(bgr)

                        Else
                            Dim acXdataEntIndex As Integer = 0
                            Dim acHandle As String = Nothing
                            Dim acPrevLayer As String = Nothing
                            Dim acPrevValue As String = Nothing
                            Dim xcLoop As Integer = 0
                            Dim xcIndex As Integer = 0

                            ' xcLoop is a small state machine over the values in order. It enters
                            ' state 1 when a value upper-cased equals bgt. On a later item it
                            ' enters state 2 if acPrevValue equals bgv, taking the handle from the
                            ' entity itself rather than from the stored text. On a still later
                            ' item it takes that item's value as the previous layer if acPrevValue
                            ' equals bgx.
                            For Each item As TypedValue In acXdataEnt
                                acXdataEntIndex = acXdataEntIndex + 1
                                If item.Value.ToString.ToUpper = bgt Then
                                    acPrevValue = item.Value.ToString.ToUpper
                                    xcLoop = 1
                                    xcIndex = acXdataEntIndex
                                End If
                                ' The index guard makes each state advance happen on a later item
                                ' than the one that set the previous state. For a buffer [app,
                                ' handle, layer] written by HideObjects, item 1 can start the
                                ' sequence, item 2 advances it and item 3 supplies the layer.
                                If xcLoop = 1 And acPrevValue = bgv And acXdataEntIndex > xcIndex Then
                                    acHandle = ent.Handle.ToString
                                    xcLoop = 2
                                    xcIndex = acXdataEntIndex
                                End If
                                If xcLoop = 2 And acPrevValue = bgx And acHandle IsNot Nothing And acXdataEntIndex > xcIndex Then
                                    acPrevLayer = item.Value.ToString()
                                    xcLoop = 0
                                    xcIndex = 0
                                End If
                                ' Once the handle, the layer and acPrevValue are all set, the
                                ' entity is reset and the state is cleared, so a further matching
                                ' sequence later in the same buffer would be handled again.
                                If acPrevValue IsNot Nothing And acPrevLayer IsNot Nothing And acHandle IsNot Nothing Then

                                    ' check if there is layer name
                                    Dim PrevLayerExist As String = checkLayerExist(acPrevLayer, HostApplicationServices.WorkingDatabase)

                                    If PrevLayerExist IsNot Nothing Then
                                        ' resetLayer opens the entity again by handle in its own
                                        ' transaction, nested inside tr, and also strips the
                                        ' XData.
                                        resetLayer(acHandle, acPrevLayer, HostApplicationServices.WorkingDatabase)
                                    Else
                                        ' When the saved layer has since been removed, the entity
                                        ' stays on the current layer and is counted as an XData
                                        ' error instead of restored.
                                        ed.WriteMessage(bgz + acPrevLayer + bhb)
                                        Count = Count - 1
                                        XdataError = XdataError + 1
                                    End If

                                    ' reset variable
                                    xcLoop = 0
                                    xcIndex = 0
                                    acHandle = Nothing
                                    acPrevLayer = Nothing
                                    acPrevValue = Nothing
                                End If

                            Next
                            acXdataEnt.Dispose()
                        End If
                    Next
                    tr.Commit()
                    tr.Dispose()
                    ' Each summary line is printed only when its counter is above zero, with the
                    ' same singular/plural suffix rule as the hide command.
                    If BlankedError > 0 Then ed.WriteMessage(bhd, BlankedError, If(BlankedError = 1, "", "s"))
                    If XdataError > 0 Then ed.WriteMessage(bhf, XdataError, If(XdataError = 1, "", "s"))
                    If Count > 0 Then ed.WriteMessage(bhh, Count, If(Count = 1, "", "s"))
                End Using
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub


    ''' ****************** UNHIDE SELECTED OBJECTS
    Public Shared Sub RestoreObjects()
        ' Does the same as RestoreAllObjects but on a user selection limited to layer bhr. Before
        ' the prompt it runs a command built from bhv, bhx and bhz. After the selection is
        ' processed it runs one built from bix, biz and bjb. On Error or Cancel it calls
        ' layerStatsCheck again and returns without that closing command.
        Try

            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor

            ' Check if layer exist
            Dim LayerExist As String = checkLayerExist(bhj, HostApplicationServices.WorkingDatabase)

            If LayerExist Is Nothing Then
                ed.WriteMessage(bhl)
                Return
            End If

            ' ##################### Check for blanked objects #####################
            Dim blankedCount As Integer = blankedObjectExist(bhn)

            If blankedCount = 0 Then
                ed.WriteMessage(bhp)
                Return
            End If

            Dim acTypValAr(0) As TypedValue
            acTypValAr(0) = New TypedValue(DxfCode.LayerName, bhr)
            Dim acSelFtr As SelectionFilter = New SelectionFilter(acTypValAr)

            ' ask the user to select objects
            Dim acSSPrompt As PromptSelectionOptions = New PromptSelectionOptions()
            acSSPrompt.AllowDuplicates = False
            ' Locked-layer objects are rejected here, unlike in HideObjects, because this loop
            ' never unlocks a layer before writing.
            acSSPrompt.RejectObjectsOnLockedLayers = True
            acSSPrompt.MessageForAdding = bht

            ' check layer
            layerStatsCheck()

            Dim prSelRes As PromptSelectionResult = Nothing
            Dim BlankedError As Integer = 0
            Dim XdataError As Integer = 0
            Dim Count As Integer = 0

            ' This command runs after layerStatsCheck, so it acts on the layer state that call has
            ' just forced, before the user picks anything.
            CommandLine.Command(bhv, bhx, bhz, "")

            prSelRes = ed.GetSelection(acSSPrompt, acSelFtr)

            ' An Error or Cancel status still calls layerStatsCheck before returning, so the layer
            ' state forced at the start of the command is applied again.
            If prSelRes.Status = PromptStatus.Error Then
                ed.WriteMessage(bib)

                ' check layer
                layerStatsCheck()
                Return
            ElseIf prSelRes.Status = PromptStatus.Cancel Then
                ' check layer
                layerStatsCheck()
                Return
            ElseIf prSelRes.Status = PromptStatus.OK Then

                ' objects selected, so perform command
                Count = 0
                BlankedError = 0
                XdataError = 0
                Count = prSelRes.Value.Count

                Dim tr As Transaction = _
                        acDoc.TransactionManager.StartTransaction()

                Using tr
                    Dim ent As Entity
                    For Each id As ObjectId In prSelRes.Value.GetObjectIds
                        ' Open the entity for write.
                        ent = tr.GetObject(id, OpenMode.ForWrite)

                        ' get the object's extended data for the application, if it exists
                        Dim acXdataEnt As ResultBuffer = ent.GetXDataForApplication(bid)
                        If acXdataEnt Is Nothing Then
                            Count = Count - 1
                            ' BlankedError counts selected objects without this application's XData;
                            ' they are left where they are.
                            BlankedError = BlankedError + 1
                            ed.WriteMessage(bif)

                        Else
                            Dim acXdataEntIndex As Integer = 0
                            Dim acHandle As String = Nothing
                            Dim acPrevLayer As String = Nothing
                            Dim acPrevValue As String = Nothing
                            Dim xcLoop As Integer = 0
                            Dim xcIndex As Integer = 0

                            For Each item As TypedValue In acXdataEnt
                                acXdataEntIndex = acXdataEntIndex + 1
                                ' This uses the same three-state parse as RestoreAllObjects, with
                                ' bih, bij and bil as the markers and the same later-item guards.
                                If item.Value.ToString.ToUpper = bih Then
                                    acPrevValue = item.Value.ToString.ToUpper
                                    xcLoop = 1
                                    xcIndex = acXdataEntIndex
                                End If
                                If xcLoop = 1 And acPrevValue = bij And acXdataEntIndex > xcIndex Then
                                    acHandle = ent.Handle.ToString
                                    xcLoop = 2
                                    xcIndex = acXdataEntIndex
                                End If
                                If xcLoop = 2 And acPrevValue = bil And acHandle IsNot Nothing And acXdataEntIndex > xcIndex Then
                                    acPrevLayer = item.Value.ToString()
                                    xcLoop = 0
                                    xcIndex = 0
                                End If

                                If acPrevValue IsNot Nothing And acPrevLayer IsNot Nothing And acHandle IsNot Nothing Then

                                    ' check if there is layer name
                                    Dim PrevLayerExist As String = checkLayerExist(acPrevLayer, HostApplicationServices.WorkingDatabase)

                                    ' The saved layer must still exist, otherwise the entity is
                                    ' counted in XdataError and the count of restored entities
                                    ' drops by one.
                                    If PrevLayerExist IsNot Nothing Then
                                        resetLayer(acHandle, acPrevLayer, HostApplicationServices.WorkingDatabase)
                                    Else
                                        ed.WriteMessage(bin + acPrevLayer + bip)
                                        Count = Count - 1
                                        XdataError = XdataError + 1
                                    End If

                                    ' reset variable
                                    xcLoop = 0
                                    xcIndex = 0
                                    acHandle = Nothing
                                    acPrevLayer = Nothing
                                    acPrevValue = Nothing
                                End If

                            Next
                            acXdataEnt.Dispose()
                        End If
                    Next

                    tr.Commit()
                    tr.Dispose()

                    If BlankedError > 0 Then ed.WriteMessage(bir, BlankedError, If(BlankedError = 1, "", "s"))
                    If XdataError > 0 Then ed.WriteMessage(bit, XdataError, If(XdataError = 1, "", "s"))
                    If Count > 0 Then ed.WriteMessage(biv, Count, If(Count = 1, "", "s"))
                End Using
            End If
            ' This closing command is reached only after an OK selection or an unexpected status,
            ' never after Error or Cancel.
            CommandLine.Command(bix, biz, bjb, "")

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub


    ''' ****************** CLEAN DRAWING
    Public Shared Sub CleanDrawing()
        ' Scans every entity in the drawing, with no filter, and moves two kinds onto layer bjd,
        ' which is created with ACI color 3 if needed. The first kind is entities on layer bjj
        ' that lack XData for bjh. The second is entities that have that XData and are not on bjn,
        ' whose XData is cleared first. It reports how many entities were moved.
        Try
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor
            Dim acCurDb As Database = acDoc.Database

            ' blank layer
            Dim blLayer As String = bjd

            ' request for objects, do not ask to select any object
            Dim acSSPrompt As PromptSelectionResult = ed.SelectAll()

            If acSSPrompt.Status = PromptStatus.Error Then
                ed.WriteMessage(bjf)
                Return
            ElseIf acSSPrompt.Status = PromptStatus.OK Then

                ' check layer
                layerStatsCheck()

                ' objects selected, so perform command
                Dim Count As Integer = 0

                Dim tr As Transaction = _
                    acDoc.TransactionManager.StartTransaction()

                Using tr
                    Dim ent As Entity
                    For Each id As ObjectId In acSSPrompt.Value.GetObjectIds

                        ' Open the entity for read.
                        ent = tr.GetObject(id, OpenMode.ForRead)

                        ' get the object's extended data for the application, if it exists
                        Dim acXdataEnt As ResultBuffer = ent.GetXDataForApplication(bjh)

                        ' The two branches cannot both apply to one entity, because this one needs
                        ' the XData to be absent and the next needs it present.
                        If acXdataEnt Is Nothing And ent.Layer = bjj Then
                            ent.UpgradeOpen()
                            Count = Count + 1
                            ed.WriteMessage(bjl)
                            ' CreateLayerCleaned returns early once the layer exists, so calling
                            ' it for every moved entity creates the layer only on the first call.
                            CreateLayerCleaned(blLayer, 3, acCurDb)
                            ent.Layer = blLayer
                        End If

                        ' Entities in this branch may sit on a locked layer, so the lock is lifted
                        ' before UpgradeOpen and restored afterwards.
                        If acXdataEnt IsNot Nothing And ent.Layer <> bjn Then

                            ' layerIsLocked unlocks the layer as a side effect, which lets the
                            ' following UpgradeOpen succeed.
                            Dim KeepLock As Boolean = layerIsLocked(ent.Layer)

                            ent.UpgradeOpen()
                            Count = Count + 1
                            ed.WriteMessage(bjp)
                            eraseXdata(ent, bjr)
                            CreateLayerCleaned(blLayer, 3, acCurDb)
                            ' The layer name is captured before reassignment so the relock command
                            ' targets the entity's original layer, not blLayer.
                            Dim tempLayer As String = ent.Layer
                            ent.Layer = blLayer

                            ' restore layer lock
                            If KeepLock Then CommandLine.Command(bjt, bjv, tempLayer, "")

                        End If
                    Next

                    tr.Commit()
                    tr.Dispose()
                    If Count > 0 Then
                        ' The layer name is appended to the format string itself, so only the
                        ' count and the suffix are substituted as arguments.
                        ed.WriteMessage(bjx & blLayer & ".", Count, If(Count = 1, "", "s"))
                        ed.WriteMessage(bjz & blLayer & ".")
                    End If
                    If Count = 0 Then
                        ed.WriteMessage(bkb)
                    End If
                End Using
            End If
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' *********************** GET NUMBER OF ENTITIES IN A LAYER
    Public Shared Function blankedObjectExist(ByVal promptResult As String) As Integer

        ' Counts entities on layer bkd using a layer filter with SelectAll. Any non-OK status
        ' leaves the result at 0.
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor

        Dim acTypValAr(0) As TypedValue
        acTypValAr(0) = New TypedValue(DxfCode.LayerName, bkd)
        Dim acSelFtr As SelectionFilter = New SelectionFilter(acTypValAr)

        Dim acSSPrompt As PromptSelectionResult = ed.SelectAll(acSelFtr)

        Dim BlankedObjects As Integer = 0

        If acSSPrompt.Status = PromptStatus.OK Then
            BlankedObjects = acSSPrompt.Value.Count
            ' The count is printed only when it is positive and promptResult differs from bkf. A
            ' count of 1 uses bkl and an empty suffix, and a count of 4 uses bkj and "s".
            If BlankedObjects > 0 And promptResult <> bkf Then ed.WriteMessage(bkh, If(BlankedObjects = 1, bkl, bkj), BlankedObjects, If(BlankedObjects = 1, "", "s"))
        End If

        Return BlankedObjects
    End Function

    'Change Entity layer to another layer
    Public Shared Sub resetLayer(ByVal handleName As String, ByVal layerName As String, ByVal targetDatabase As Database)

        ' The handle is resolved against the working database while the transaction runs on
        ' targetDatabase, and the callers in this class pass the working database for both. Any
        ' exception is shown by Message and swallowed, so a caller's loop carries on with the next
        ' entity.
        Try
            Dim objid As ObjectId = ObjectIdFromHandle(HostApplicationServices.WorkingDatabase, handleName)

            Using ts As Transaction = targetDatabase.TransactionManager.StartTransaction

                Dim ent As Entity = CType(ts.GetObject(objid, OpenMode.ForWrite), Entity)
                ent.Layer = layerName
                ' The layer is reassigned before the XData is stripped, and both changes are
                ' committed together.
                eraseXdata(ent, bkn)

                ts.Commit()
                ts.Dispose()
            End Using

        Catch ex As System.Exception
            Message(ex)
        End Try

    End Sub

    'ObjectId From a Handle
    Public Shared Function ObjectIdFromHandle(ByVal db As Database, ByVal strHandle As String) As ObjectId
        ' Convert the Handle (a string) to an ObjectId
        Dim handleValue As Integer = Integer.Parse(strHandle, System.Globalization.NumberStyles.AllowHexSpecifier)
        ' The handle text is parsed as hexadecimal into an Int32, so "2A3" becomes 2*256 + 10*16 +
        ' 3 = 675. GetObjectId is called with createIfNotFound False.
        Dim oHandle As New Handle(handleValue)
        Return db.GetObjectId(False, oHandle, 0)
    End Function

    ' Remove extended data
    Public Shared Sub eraseXdata(ByVal obj As Entity, ByVal regAppName As String)
        ' An XData buffer holding only the registered application name removes that application's
        ' XData from the entity.
        obj.XData = New ResultBuffer(New TypedValue(DxfCode.ExtendedDataRegAppName, regAppName))
    End Sub

    ''' *********************** CREATE LAYER
    Public Shared Function CreateLayer(ByVal layerName As String, ByVal targetDatabase As Database) As ObjectId

        ' When the layer exists, its id is returned and the read-only transaction is disposed
        ' without a commit, which aborts it with nothing to undo.
        Using ts As Transaction = targetDatabase.TransactionManager.StartTransaction

            Dim lt As LayerTable = CType(ts.GetObject(targetDatabase.LayerTableId, OpenMode.ForRead), LayerTable)
            If lt.Has(layerName) = True Then
                Return lt(layerName)
            End If

            ' Layer not there, so create a new layer
            Dim ltr As New LayerTableRecord
            ltr.Name = layerName
            ' The new layer is created frozen.
            ltr.IsFrozen = True
            lt.UpgradeOpen()
            lt.Add(ltr)
            ts.TransactionManager.AddNewlyCreatedDBObject(ltr, True)

            ts.Commit()

            Return ltr.ObjectId
        End Using

    End Function

    ''' *********************** CREATE LAYER
    Public Shared Function CreateLayerCleaned(ByVal layerName As String, ByVal color As Short, ByVal targetDatabase As Database) As ObjectId

        ' This works like CreateLayer, except the new layer is created thawed and given the ACI
        ' color index passed in. CleanDrawing passes 3.
        Using ts As Transaction = targetDatabase.TransactionManager.StartTransaction

            Dim lt As LayerTable = CType(ts.GetObject(targetDatabase.LayerTableId, OpenMode.ForRead), LayerTable)
            If lt.Has(layerName) = True Then
                Return lt(layerName)
            End If

            ' Layer not there, so create a new layer
            Dim ltr As New LayerTableRecord
            ltr.Name = layerName
            ' ColorMethod.ByAci means the color argument is read as an AutoCAD Color Index.
            ltr.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, color)
            ltr.IsFrozen = False
            lt.UpgradeOpen()
            lt.Add(ltr)
            ts.TransactionManager.AddNewlyCreatedDBObject(ltr, True)

            ts.Commit()

            Return ltr.ObjectId
        End Using

    End Function

    ''' *********************** CHECK IF LAYER EXIST
    Public Shared Function checkLayerExist(ByVal layerName As String, _
                                           ByVal targetDatabase As Database) As String

        ' Returns the name itself rather than a Boolean. Callers test for Nothing to detect a
        ' missing layer.
        Using ts As Transaction = targetDatabase.TransactionManager.StartTransaction

            Dim lt As LayerTable = CType(ts.GetObject(targetDatabase.LayerTableId, OpenMode.ForRead), LayerTable)
            If lt.Has(layerName) = True Then
                Return layerName
            End If

            Return Nothing

        End Using
    End Function

    ''' ******************** Check the state of the hidden layer
    Public Shared Sub layerStatsCheck()
        ' Forces the state of layer bkv. If system variable bkp matches bkr, bkt is set to "0".
        ' The layer is then unlocked, turned on and frozen. When system variable bkx is 0 and
        ' VportLayerFrozens(bkz) reports True, a command built from blb, bld and blf with the
        ' option "c" runs and blh is printed.
        Dim acCurDb = HostApplicationServices.WorkingDatabase
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Try
            Dim sysVarText As String = CType(Application.GetSystemVariable(bkp), String)
            ' The system variable is compared upper-cased, so a value in any letter case matches
            ' bkr.
            If sysVarText.ToUpper = bkr Then
                Application.SetSystemVariable(bkt, "0")
            End If

            Using ts As Transaction = acCurDb.TransactionManager.StartTransaction

                Dim lt As LayerTable = CType(ts.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite), LayerTable)


                For Each layerId As ObjectId In lt
                    Dim layerRec = CType(ts.GetObject(layerId, OpenMode.ForWrite), LayerTableRecord)

                    ' Only the layer name is upper-cased, so this matches only when bkv is written
                    ' in upper case. Every layer record is opened for write to reach it.
                    If layerRec.Name.ToUpper = bkv Then

                        If layerRec.IsLocked Then layerRec.IsLocked = False
                        If layerRec.IsOff Then layerRec.IsOff = False
                        If layerRec.IsFrozen = False Then layerRec.IsFrozen = True

                        Dim sysVarValue As Short = CType(Application.GetSystemVariable(bkx), Short)

                        ' The viewport check runs only when system variable bkx reads 0.
                        If sysVarValue = 0 Then
                            If VportLayerFrozens(bkz) Then
                                CommandLine.Command(blb, bld, blf, "c", "")
                                ed.WriteMessage(blh)
                            End If
                        End If
                    End If
                Next

                ts.Commit()
                ts.Dispose()


            End Using

        Catch ex As System.Exception
            Message(ex)
        End Try

    End Sub

    ''' ************* CHECK VPORT
    Public Shared Function VportLayerFrozens(layerName As String) As Boolean
        ' Returns whether layerName is frozen in the current viewport. It returns False when the
        ' layer does not exist. The current viewport id must open as a Viewport, otherwise the
        ' cast throws to the caller's catch.
        Dim ltLayerId As ObjectId = ObjectId.Null
        Dim Frozen = False
        Dim acCurDb = HostApplicationServices.WorkingDatabase
        Dim doc = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Dim vpid As ObjectId = ed.CurrentViewportObjectId

        Using tr As Transaction = _
                  ed.Document.TransactionManager.StartTransaction()

            Dim vport As Viewport = CType(tr.GetObject(vpid, OpenMode.ForWrite), Viewport)

            Using ts As Transaction = acCurDb.TransactionManager.StartTransaction

                Dim lt As LayerTable = CType(ts.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite), LayerTable)

                ' The layer id is needed because IsLayerFrozenInViewport takes an ObjectId, not a
                ' name.
                If lt.Has(layerName) = True Then
                    ltLayerId = lt(layerName)
                    Frozen = vport.IsLayerFrozenInViewport(ltLayerId)

                    If Frozen = True Then
                        For Each layerId As ObjectId In lt
                            Dim layerRec = CType(ts.GetObject(layerId, OpenMode.ForWrite), LayerTableRecord)

                            If layerRec.Name.ToUpper = layerName Then
                                Dim Ablank As Boolean = layerRec.IsFrozen
                            End If
                        Next
                    End If

                End If
                ts.Commit()
                ts.Dispose()
            End Using
            tr.Commit()
            tr.Dispose()

        End Using
        Return Frozen
    End Function

    ''' ********************* VIEWPORT SCALE
    <CommandMethodAttribute("PXC_CvportScale")>
    Public Sub CurrentVportScale()

        ' The same cast applies here: in model space there is no Viewport to read, and the error
        ' is shown instead of a scale.
        Try
            ' Prints the CustomScale of the current viewport. Nothing is written, so the
            ' transaction is disposed without a commit.
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor

            Dim vpid As ObjectId = ed.CurrentViewportObjectId

            Using tr As Transaction = _
                ed.Document.TransactionManager.StartTransaction()

                Dim vport As Viewport = _
                    CType(tr.GetObject(vpid, OpenMode.ForRead), Viewport)
                ed.WriteMessage(vport.CustomScale.ToString)
            End Using
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' ******************** LAYER IS LOCKED
    Public Shared Function layerIsLocked(ByVal layerName As String) As Boolean
        ' Has a side effect: a matching locked layer is unlocked and committed, and True is
        ' returned so the caller can relock it later.
        Dim acCurDb = HostApplicationServices.WorkingDatabase
        Dim lock As Boolean = False

        Using ts As Transaction = acCurDb.TransactionManager.StartTransaction
            Dim lt As LayerTable = CType(ts.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite), LayerTable)
            ' select the Layer in the list of layers
            For Each layerId As ObjectId In lt
                Dim layerRec = CType(ts.GetObject(layerId, OpenMode.ForWrite), LayerTableRecord)

                ' The match ignores case, and layer names are unique, so at most one record sets
                ' the result.
                If String.Equals(layerRec.Name, layerName, StringComparison.OrdinalIgnoreCase) Then
                    If layerRec.IsLocked Then
                        layerRec.IsLocked = False
                        lock = True
                    Else
                        lock = False
                    End If
                End If
            Next

            ts.Commit()
            ts.Dispose()

            Return lock
        End Using
    End Function


    ''' ****************** LAYER BLANKED ON
    Public Shared Sub layerBlankedOn()
        ' Turns layer blj back on if it is off. Its matching uses the upper-cased name, as in
        ' layerStatsCheck.
        Dim acCurDb = HostApplicationServices.WorkingDatabase

        Try
            Using ts As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim lt As LayerTable = CType(ts.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite), LayerTable)
                ' select the Layer in the list of layers
                For Each layerId As ObjectId In lt
                    Dim layerRec = CType(ts.GetObject(layerId, OpenMode.ForWrite), LayerTableRecord)

                    If layerRec.Name.ToUpper = blj Then
                        If layerRec.IsOff Then layerRec.IsOff = False
                    End If
                Next
                ts.Commit()
                ts.Dispose()
            End Using
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' ****************** LAYER IS FROZEN
    Public Shared Sub layerBlankedThawed()
        ' Thaws layer bll. For that layer it also prints blp whenever system variable bln reads 0.
        Dim acCurDb = HostApplicationServices.WorkingDatabase
        Dim doc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = doc.Editor

        Try
            Using ts As Transaction = acCurDb.TransactionManager.StartTransaction
                Dim lt As LayerTable = CType(ts.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite), LayerTable)
                ' select the Layer in the list of layers
                For Each layerId As ObjectId In lt
                    Dim layerRec = CType(ts.GetObject(layerId, OpenMode.ForWrite), LayerTableRecord)

                    If layerRec.Name.ToUpper = bll Then
                        If layerRec.IsFrozen Then layerRec.IsFrozen = False
                        Dim sysVarValue As Short = CType(Application.GetSystemVariable(bln), Short)
                        If sysVarValue = 0 Then ed.WriteMessage(blp)
                    End If
                Next
                ts.Commit()
                ts.Dispose()
            End Using
        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' **************** REGAPP
    Private Shared Sub regApp(ByVal appName As String)
        ' Registers appName in the RegAppTable if it is missing. XData for an application cannot
        ' be attached until that application is registered, which is why HideObjects and SetXData
        ' call this before writing.
        Dim acDoc As Document = _
            Application.DocumentManager.MdiActiveDocument
        Dim acCurDb As Database = acDoc.Database
        Dim trx As Transaction = acDoc.TransactionManager.StartTransaction()

        Using trx

            Dim acRegAppTbl As RegAppTable

            'Get the Database's RegAppTable and check if the application has been added
            ' if not, add it
            acRegAppTbl = trx.GetObject(acCurDb.RegAppTableId, OpenMode.ForRead, False)

            ' The table is opened for read and upgraded only when a record has to be added.
            If acRegAppTbl.Has(appName) = False Then

                acRegAppTbl.UpgradeOpen()
                Dim acRegAppTblRec As New RegAppTableRecord

                acRegAppTblRec.Name = appName
                acRegAppTbl.Add(acRegAppTblRec)
                trx.AddNewlyCreatedDBObject(acRegAppTblRec, True)
            End If

            trx.Commit()

        End Using
    End Sub

    ''' *********************** GET XDATA FOR OBJECT
    <CommandMethodAttribute("PXC_GXD")>
    Public Shared Sub GetXData()
        ' Prints every XData entry on one picked object, for all applications, with a zero-based
        ' index, its DXF type code and its value.
        Try
            Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
            Dim ed As Editor = acDoc.Editor

            Dim peoObject As PromptEntityOptions = _
                    New PromptEntityOptions(blr)

            Dim peoResult As PromptEntityResult = _
                    ed.GetEntity(peoObject)

            If peoResult.Status = PromptStatus.Cancel Then
                ed.WriteMessage(blt)
                Return
            End If

            If peoResult.Status = PromptStatus.Error Then
                ed.WriteMessage(blv)
                Return
            End If

            If peoResult.Status = PromptStatus.OK Then

                ' start a transaction
                Dim trXData As Transaction = _
                        acDoc.TransactionManager.StartTransaction

                Using trXData

                    ' get the selected object
                    Dim obj As DBObject = _
                        trXData.GetObject(peoResult.ObjectId, OpenMode.ForRead)

                    ' get the extended data of the object
                    Dim objRBuf As ResultBuffer = obj.XData()

                    ' is there extended data for this object ?
                    If objRBuf Is Nothing Then
                        ed.WriteMessage(blx)
                    Else
                        Dim rbIndex As Integer = 0
                        ' rbIndex starts at 0, so the first entry, which is the application name,
                        ' is listed as index 0.
                        For Each item As TypedValue In objRBuf
                            ed.WriteMessage(blz, rbIndex, item.TypeCode, item.Value)
                            rbIndex = rbIndex + 1
                        Next

                        objRBuf.Dispose()
                    End If

                End Using
            End If

        Catch ex As System.Exception
            Message(ex)
        End Try
    End Sub

    ''' *********************** SET XDATA FOR OBJECT
    Public Shared Sub SetXData()
        ' Writes a single ASCII string bmh under application bmf on a picked object, after
        ' registering bmd. Assigning the buffer replaces any existing XData for that application.
        ' A non-OK pick does nothing.
        Dim acDoc As Document = Application.DocumentManager.MdiActiveDocument
        Dim ed As Editor = acDoc.Editor
        Dim peoObject As PromptEntityOptions = _
                New PromptEntityOptions(bmb)
        Dim peoResult As PromptEntityResult = ed.GetEntity(peoObject)

        If peoResult.Status = PromptStatus.OK Then
            Dim trXData As Transaction = acDoc.TransactionManager.StartTransaction

            Using trXData
                Dim obj As DBObject = trXData. _
                    GetObject(peoResult.ObjectId, OpenMode.ForWrite)
                regApp(bmd)

                Dim acRBEntity As ResultBuffer = New ResultBuffer( _
                    New TypedValue(DxfCode.ExtendedDataRegAppName, bmf), _
                    New TypedValue(DxfCode.ExtendedDataAsciiString, bmh))

                obj.XData = acRBEntity
                acRBEntity.Dispose()

                trXData.Commit()
            End Using
        End If


    End Sub
    ''' <summary>
    ''' Shows the full exception text in a modal error box. The empty catch swallows any failure to
    ''' display it, so Message itself never throws into the command that called it.
    ''' </summary>
    Public Shared Sub Message(ByVal ex As System.Exception)
        Try
            System.Windows.Forms.MessageBox.Show(ex.ToString(), bmj, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
        Catch
        End Try
    End Sub
End Class
