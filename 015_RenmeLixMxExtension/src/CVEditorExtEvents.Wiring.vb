' Keeps the editor's edit events connected to this class's _Editor_* handlers for as long as they
' are wanted, and disconnects them later. WireEditorEvents hooks two groups: seven IEditEvents
' handlers first, then five IEditEvents2 handlers, and the second group only if the editor also
' has that interface. UnWireEditorEvents removes each group only when that group's first delegate
' field is set. It then clears those two fields, so a later WireEditorEvents call passes its guard
' and wires again.
Imports ESRI.ArcGIS.Editor

''' <summary>
''' The wiring half of CVEditorExtEvents: the ArcMap editor's events are forwarded to the
''' _Editor_* listeners through the delegates the class keeps, so they can be removed again.
''' </summary>
Partial Friend Class CVEditorExtEvents

    Private Sub WireEditorEvents()
        ' TryCast gives Nothing when _Editor is Nothing or lacks the interface, and never throws.
        Dim ev As IEditEvents_Event = TryCast(_Editor, IEditEvents_Event)
        Dim ev2 As IEditEvents2_Event = TryCast(_Editor, IEditEvents2_Event)
        ' Wired once: a second Start leaves the first set of listeners in place.
        If ev Is Nothing OrElse _dOnStartEditingE IsNot Nothing Then Exit Sub

        ' These fields keep the delegates that were added, so UnWireEditorEvents hands
        ' RemoveHandler these same instances.
        _dOnStartEditingE = AddressOf _Editor_EditingStarted
        _dOnStopEditingE = AddressOf _Editor_EditingStopped
        _dOnCreateFeatureE = AddressOf _Editor_FeatureCreated
        _dOnChangeFeatureE = AddressOf _Editor_FeatureChanged
        _dOnDeleteFeatureE = AddressOf _Editor_FeatureDeleted
        _dOnUndoE = AddressOf _Editor_OperationUndo
        _dOnRedoE = AddressOf _Editor_OperationRedo
        AddHandler ev.OnStartEditing, _dOnStartEditingE
        AddHandler ev.OnStopEditing, _dOnStopEditingE
        AddHandler ev.OnCreateFeature, _dOnCreateFeatureE
        AddHandler ev.OnChangeFeature, _dOnChangeFeatureE
        AddHandler ev.OnDeleteFeature, _dOnDeleteFeatureE
        AddHandler ev.OnUndo, _dOnUndoE
        AddHandler ev.OnRedo, _dOnRedoE

        ' An editor without IEditEvents2 keeps only the first group. _dOnStartOperationE then
        ' stays Nothing, and UnWireEditorEvents skips the second group.
        If ev2 Is Nothing Then Exit Sub
        _dOnStartOperationE = AddressOf _Editor_OperationStarted
        _dBeforeStopOperationE = AddressOf _Editor_OperationBeforeStopped
        _dOnStopOperationE = AddressOf _Editor_OperationStopped
        _dOnAbortE = AddressOf _Editor_OperationAborted
        _dBeforeStopEditingE = AddressOf _Editor_BeforeEditingStopped
        AddHandler ev2.OnStartOperation, _dOnStartOperationE
        AddHandler ev2.BeforeStopOperation, _dBeforeStopOperationE
        AddHandler ev2.OnStopOperation, _dOnStopOperationE
        AddHandler ev2.OnAbort, _dOnAbortE
        AddHandler ev2.BeforeStopEditing, _dBeforeStopEditingE
    End Sub

    Private Sub UnWireEditorEvents()
        Dim ev As IEditEvents_Event = TryCast(_Editor, IEditEvents_Event)
        Dim ev2 As IEditEvents2_Event = TryCast(_Editor, IEditEvents2_Event)
        ' The first delegate of each group guards the whole group, since all of a group's fields
        ' are set together.
        If ev IsNot Nothing AndAlso _dOnStartEditingE IsNot Nothing Then
            RemoveHandler ev.OnStartEditing, _dOnStartEditingE
            RemoveHandler ev.OnStopEditing, _dOnStopEditingE
            RemoveHandler ev.OnCreateFeature, _dOnCreateFeatureE
            RemoveHandler ev.OnChangeFeature, _dOnChangeFeatureE
            RemoveHandler ev.OnDeleteFeature, _dOnDeleteFeatureE
            RemoveHandler ev.OnUndo, _dOnUndoE
            RemoveHandler ev.OnRedo, _dOnRedoE
        End If
        ' This check is separate from the first one, so an editor wired with only the base
        ' interface is still unwired cleanly.
        If ev2 IsNot Nothing AndAlso _dOnStartOperationE IsNot Nothing Then
            RemoveHandler ev2.OnStartOperation, _dOnStartOperationE
            RemoveHandler ev2.BeforeStopOperation, _dBeforeStopOperationE
            RemoveHandler ev2.OnStopOperation, _dOnStopOperationE
            RemoveHandler ev2.OnAbort, _dOnAbortE
            RemoveHandler ev2.BeforeStopEditing, _dBeforeStopEditingE
        End If
        ' Only the two guard fields are cleared. The other delegate fields stay set, but each is
        ' overwritten before it is used again.
        _dOnStartEditingE = Nothing
        _dOnStartOperationE = Nothing
    End Sub

End Class
