' Keeps the analysis's assumption, indicator and analysis-level tag-value lists as synchronized
' ArrayLists, and reaches attributes and layer tag values through the layers held by
' CVAnalysisManager. Every lookup by type, name or ID goes through GetElements, which builds a new
' list on each call, and name matching goes through a case-insensitive IndexOf. Delete and rename
' first locate an element, then clean up its ranges, alerts, values, links or formula references,
' and raise events through the ICVAnalysisEvents set by Initialize. The most recently constructed
' instance is reachable through Instance until it is disposed. Three helper classes wrap an
' instance to expose assumptions, indicators and attributes as typed collections.
Imports System.Windows.Forms
Imports RenmeLix.CV2.General

Public Class CVElements

	''' <summary>
	''' Holds the most recently constructed instance; Dispose clears it only while it still points
	''' at the disposing object.
	''' </summary>
	Private Shared _EM As CVElements
	''' <summary>
	''' Set by the constructor and checked and cleared by Dispose.
	''' </summary>
	Private _bIAmSingleton As Boolean
	''' <summary>
	''' Stays Nothing until Initialize runs; every raise below checks for Nothing, so no events are
	''' sent before Initialize or after Dispose.
	''' </summary>
	Private _Events As ICVAnalysisEvents

	''' <summary>
	''' The synchronized wrappers lock single calls but not enumeration, which is why IndexOf and
	''' the AllFormula case lock SyncRoot while iterating.
	''' </summary>
	Private _Assumptions As ArrayList = ArrayList.Synchronized(New ArrayList)
	Private _Indicators As ArrayList = ArrayList.Synchronized(New ArrayList)
	Private _TagScValues As ArrayList = ArrayList.Synchronized(New ArrayList)

	''' <summary>
	''' Each construction replaces the shared instance, so Instance returns whichever object was
	''' created last.
	''' </summary>
	Sub New()
		_bIAmSingleton = True
		_EM = Me
	End Sub

	''' <summary>
	''' The analysis object must also implement ICVAnalysisEvents, or CType throws
	''' InvalidCastException.
	''' </summary>
	Friend Sub Initialize(ByVal Analysis As Analysis.ICVAnalysis)
		_Events = CType(Analysis, ICVAnalysisEvents)
	End Sub

	<DebuggerStepThrough()> _
	Public Shared Function Instance() As CVElements
		Return _EM
	End Function

	''' <summary>
	''' Clears the lists before dropping them, and releases the shared instance only if it is still
	''' this object, so disposing an older instance leaves a newer one in place.
	''' </summary>
	Public Sub Dispose()
		ClearElements()
		_Events = Nothing
		_Assumptions = Nothing
		_Indicators = Nothing
		_TagScValues = Nothing
		If _bIAmSingleton AndAlso _EM Is Me Then _EM = Nothing
		_bIAmSingleton = False
	End Sub

#Region "Maintain Elements"

	Private Sub ClearElements()
		_Assumptions.Clear()
		_Indicators.Clear()
		_TagScValues.Clear()
	End Sub

#End Region

	''' <summary>
	''' The setter stores the caller's list as is, so GetElements and the locking in IndexOf then
	''' work on that list and its SyncRoot.
	''' </summary>
	<XMLSerialize(-1)> _
	Public Property Assumptions() As ArrayList
		Get
			Return _Assumptions
		End Get
		Set(ByVal Value As ArrayList)
			_Assumptions = Value
		End Set
	End Property

	<XMLSerialize(-1)> _
	Public Property Indicators() As ArrayList
		Get
			Return _Indicators
		End Get
		Set(ByVal Value As ArrayList)
			_Indicators = Value
		End Set
	End Property

	<XMLSerialize(-1)> _
	Public Property TagScValues() As ArrayList
		Get
			Return _TagScValues
		End Get
		Set(ByVal Value As ArrayList)
			_TagScValues = Value
		End Set
	End Property

	''' <summary>
	''' Always returns a new list, so callers can add or remove without touching the stored lists,
	''' though the element objects are shared. Example: with 2 assumptions, 3 indicators and one
	''' dataset holding 4 attributes, All returns 9 items; All leaves out tag values, and AllLocal
	''' leaves out attributes as well.
	''' </summary>
	Public Function GetElements(ByVal ElementType As ecv_ElementType) As ArrayList
		Dim cElements As New ArrayList
		Select Case ElementType
			Case ecv_ElementType.Assumption, ecv_ElementType.Indicator, ecv_ElementType.TagValue
				cElements.AddRange(GetCollection(ElementType))
			Case ecv_ElementType.Attribute
				Dim theLayer As ICVLayer
				' Attribute without a layer name collects the attributes of every layer in turn.
				For Each theLayer In CVAnalysisManager.Instance().Layers.GetLayers
					cElements.AddRange(GetCollection(ElementType, theLayer.Name))
				Next
			Case ecv_ElementType.All
				Dim theDataset As ICVDataset
				cElements.AddRange(_Assumptions)
				cElements.AddRange(_Indicators)
				For Each theDataset In CVAnalysisManager.Instance().Analysis.Datasets
					cElements.AddRange(theDataset.Attributes)
				Next

			Case ecv_ElementType.AllLocal
				cElements.AddRange(_Assumptions)
				cElements.AddRange(_Indicators)

			Case ecv_ElementType.AllFormula
				Dim theIndicator As ICVIndicator
				Dim theLayer As ICVLayer
				' Locking SyncRoot keeps other threads from changing the indicator list while it
				' is enumerated.
				SyncLock _Indicators.SyncRoot
					For Each theIndicator In _Indicators
						If theIndicator.HasFormula Then cElements.Add(theIndicator)
					Next
				End SyncLock

				For Each theLayer In CVAnalysisManager.Instance().Layers.GetLayers()
					Dim theAttribute As ICVAttribute
					For Each theAttribute In theLayer.Attributes
						If theAttribute.HasFormula Then cElements.Add(theAttribute)
					Next
				Next

			' Any other type, such as an unlisted enum value, raises a Warning-level exception
			' that carries the numeric value of the type.
			Case Else
				Dim sMsg As String = "Element type not allowed here: " & CInt(ElementType)
				Throw New AnalysisException(sMsg, CVErrorLevel.Warning)

		End Select
		Return cElements
	End Function

	''' <summary>
	''' Layer-scoped variant: Attribute and TagValue come from the named layer, and AllFormula keeps
	''' only that layer's attributes that have a formula; Assumption and Indicator are rejected
	''' here.
	''' </summary>
	Public Function GetElements(ByVal ElementType As ecv_ElementType, ByVal LayerName As String) As ArrayList
		Dim cElements As New ArrayList
		Select Case ElementType
			Case ecv_ElementType.Attribute, ecv_ElementType.TagValue
				cElements.AddRange(GetCollection(ElementType, LayerName))

			Case ecv_ElementType.AllFormula
				Dim oAttr As ICVAttribute
				For Each oAttr In GetCollection(ecv_ElementType.Attribute, LayerName)
					If oAttr.HasFormula Then cElements.Add(oAttr)
				Next

			Case Else
				Dim sMsg As String = "Element type not allowed: " & CInt(ElementType)
				Throw New AnalysisException(sMsg, CVErrorLevel.Warning)
		End Select
		Return cElements
	End Function

	''' <summary>
	''' Returns the stored list itself rather than a copy, so callers that must not change it copy
	''' it with AddRange; GetElements only passes the four types handled here.
	''' </summary>
	Private Function GetCollection(ByVal ElementType As ecv_ElementType, Optional ByVal LayerName As String = "") As ArrayList
		Select Case ElementType
			Case ecv_ElementType.Assumption
				Return _Assumptions
			Case ecv_ElementType.Indicator
				Return _Indicators
			Case ecv_ElementType.TagValue
				' An empty layer name selects the analysis-level tag values; any other name
				' selects that layer's tag values.
				If LayerName = "" Then
					Return _TagScValues
				Else
					Dim theLayer As CVLayer = CvAnalysisManager.Instance.Layers.GetLayer(LayerName)
					Return theLayer.GetTagValues
				End If
			Case ecv_ElementType.Attribute
				Dim theLayer As CVLayer = CVAnalysisManager.Instance.Layers.GetLayer(LayerName)
				Return theLayer.GetAttributes
		End Select
	End Function

	''' <summary>
	''' An empty category returns the same list object unchanged; otherwise a new list holds the
	''' exact, case-sensitive matches, so "Cost" keeps "Cost" but drops "cost".
	''' </summary>
	Public Function FilterByCategory(ByVal theElements As ArrayList, ByVal Category As String) As ArrayList
		If Category = "" Then Return theElements
		Dim theElement As ICVElement
		Dim theArray As New ArrayList
		For Each theElement In theElements
			If theElement.Category = Category Then theArray.Add(theElement)
		Next
		Return theArray
	End Function

	''' <summary>
	''' Linear scan over GetElements(Type); the default All searches assumptions, indicators and
	''' dataset attributes, and a missing ID throws a Critical exception, whereas IsElement returns
	''' False.
	''' </summary>
	Public Function GetElement(ByVal ID As System.Guid, Optional ByVal Type As ecv_ElementType = ecv_ElementType.All) As ICVElement
		Dim theElement As ICVElement
		For Each theElement In GetElements(Type)
			If theElement.ID.Equals(ID) Then Return theElement
		Next
		Dim sMsg As String = "Cannot find element with ID: " & ID.ToString
		Throw New AnalysisException(sMsg, CVErrorLevel.Critical)
	End Function

	''' <summary>
	''' The index comes from the same copied list it is read from, so it stays valid even if the
	''' stored list changes meanwhile.
	''' </summary>
	Public Function GetElement(ByVal Name As String, ByVal Type As ecv_ElementType) As RenmeLix.CV2.Analysis.ICVElement
		Dim cElements As ArrayList = GetElements(Type)
		Dim iIndex As Integer = IndexOf(Name, cElements)
		If iIndex < 0 Then
			Dim sMsg As String = "Cannot find " & Type.ToString & " with name: " & Name
			Throw New AnalysisException(sMsg, CVErrorLevel.Critical)
		End If
		Return CType(cElements.Item(iIndex), RenmeLix.CV2.Analysis.ICVElement)
	End Function

	''' <summary>
	''' Same as the overload above, limited to the named layer.
	''' </summary>
	Public Function GetElement(ByVal Name As String, ByVal Type As ecv_ElementType, ByVal LayerName As String) As RenmeLix.CV2.Analysis.ICVElement
		Dim cElements As ArrayList = GetElements(Type, LayerName)
		Dim iIndex As Integer = IndexOf(Name, cElements)
		If iIndex < 0 Then
			Dim sMsg As String = "Cannot find " & Type.ToString & " with name: " & Name
			Throw New AnalysisException(sMsg, CVErrorLevel.Critical)
		End If
		Return CType(cElements.Item(iIndex), RenmeLix.CV2.Analysis.ICVElement)
	End Function

	''' <summary>
	''' Non-throwing counterparts of the GetElement overloads, using the same matching rules.
	''' </summary>
	Public Function IsElement(ByVal ID As System.Guid, Optional ByVal Type As ecv_ElementType = ecv_ElementType.All) As Boolean
		Dim theElement As ICVElement
		For Each theElement In GetElements(Type)
			If theElement.ID.Equals(ID) Then Return True
		Next
		Return False
	End Function

	Public Function IsElement(ByVal Name As String, ByVal Type As ecv_ElementType) As Boolean
		Return (IndexOf(Name, GetElements(Type)) >= 0)
	End Function

	Public Function IsElement(ByVal Name As String, ByVal Type As ecv_ElementType, ByVal LayerName As String) As Boolean
		Return (IndexOf(Name, GetElements(Type, LayerName)) >= 0)
	End Function

	''' <summary>
	''' The empty first case lets Assumption, Indicator and TagValue through; Attribute must use the
	''' layer overload. A MaxLength of 0 is passed on to the name generator.
	''' </summary>
	Public Function GetValidName(ByVal TryName As String, ByVal Type As ecv_ElementType) As String
		Dim cElements As ArrayList
		Select Case Type
			Case ecv_ElementType.Assumption, ecv_ElementType.Indicator, ecv_ElementType.TagValue
			Case ecv_ElementType.Attribute
				Dim sMsg As String = "Method for Element type: " & Type & " requires a Layer name."
				Throw New AnalysisException(sMsg, CVErrorLevel.Warning)
			Case Else
				Dim sMsg As String = "Method not allowed for Element type: " & Type
				Throw New AnalysisException(sMsg, CVErrorLevel.Warning)
		End Select
		cElements = GetElements(Type)
		TryName = GetValidNewName(TryName, cElements, 0)
		Return TryName
	End Function

	''' <summary>
	''' Accepts only Attribute and TagValue, and forwards MaxLength to StringMod.AppendNumber when a
	''' numbered name is needed.
	''' </summary>
	Public Function GetValidName(ByVal TryName As String, ByVal Type As ecv_ElementType, ByVal LayerName As String, Optional ByVal MaxLength As Integer = 0) As String
		Dim cElements As ArrayList
		Select Case Type
			Case ecv_ElementType.Attribute, ecv_ElementType.TagValue
			Case ecv_ElementType.Assumption, ecv_ElementType.Indicator
				Dim sMsg As String = "Method for Element type: " & Type & " requires no Layer name."
				Throw New AnalysisException(sMsg, CVErrorLevel.Warning)
			Case Else
				Dim sMsg As String = "Method not allowed for Element type: " & Type
				Throw New AnalysisException(sMsg, CVErrorLevel.Warning)
		End Select
		cElements = GetElements(Type, LayerName)
		TryName = GetValidNewName(TryName, cElements, MaxLength)
		Return TryName
	End Function

	''' <summary>
	''' Cleaning runs before the uniqueness check, so the check sees the final characters of the
	''' name.
	''' </summary>
	Private Function GetValidNewName(ByVal Name As String, ByVal theElements As ArrayList, Optional ByVal MaxLength As Integer = 0) As String
		Return GetUniqueName(GetCleanName(Name), theElements, MaxLength)
	End Function

	''' <summary>
	''' Trims, falls back to "New Element" when empty, cuts to 50 characters, then swaps brackets,
	''' braces, colon, comma, quotes, CR and LF for underscores. Example: "  Rate (a,b) " becomes
	''' "Rate _a_b_"; each swap keeps the length, so the 50 limit still holds.
	''' </summary>
	Public Function GetCleanName(ByVal Name As String) As String
		Dim c As Char
		Name = Name.Trim
		If Name = "" Then Name = "New Element"
		If Name.Length > 50 Then Name = Name.Substring(0, 50)
		For Each c In New Char() {"("c, ")"c, "["c, "]"c, "{"c, "}"c, ":"c, ","c, """"c, "'"c, ControlChars.Cr, ControlChars.Lf}
			Name = Name.Replace(c, "_"c)
		Next
		Return Name
	End Function

	''' <summary>
	''' Keeps calling AppendNumber until no element has the name in any letter case; the loop stops
	''' only once AppendNumber yields an unused name.
	''' </summary>
	Private Function GetUniqueName(ByVal Name As String, ByVal theElements As ArrayList, Optional ByVal MaxLength As Integer = 0) As String
		While (IndexOf(Name, theElements) >= 0)
			Name = StringMod.AppendNumber(Name, MaxLength)
		End While
		Return Name
	End Function

	''' <summary>
	''' Compares lowercase names under a lock on SyncRoot and returns the position of the first
	''' match, or -1 when none matches or the list is empty.
	''' </summary>
	Private Function IndexOf(ByVal Name As String, ByVal Col As ArrayList) As Integer
		Dim theElement As ICVElement
		Dim sLowerName = Name.ToLower
		Dim iIndex As Integer = -1
		SyncLock Col.SyncRoot
			For Each theElement In Col
				If sLowerName = theElement.Name.ToLower Then
					iIndex = Col.IndexOf(theElement)
					Exit For
				End If
			Next
		End SyncLock
		Return iIndex
	End Function

	''' <summary>
	''' Works on the stored lists rather than copies, so the removal lasts; TagValue here means the
	''' analysis-level tag values.
	''' </summary>
	Public Sub DeleteElement(ByVal Name As String, ByVal ElementType As ecv_ElementType)
		Dim theCol As ArrayList
		Select Case ElementType
			Case ecv_ElementType.Assumption
				theCol = _Assumptions
			Case ecv_ElementType.Indicator
				theCol = _Indicators
			Case ecv_ElementType.TagValue
				theCol = _TagScValues
			Case Else
				Dim sMsg As String = "Method not allowed for Element type: " & ElementType
				Throw New AnalysisException(sMsg, CVErrorLevel.Warning)
		End Select
		DeleteIt(Name, theCol)
	End Sub

	''' <summary>
	''' The layer is looked up before the type check, so GetLayer runs even for a type that is then
	''' rejected.
	''' </summary>
	Public Sub DeleteElement(ByVal Name As String, ByVal ElementType As ecv_ElementType, ByVal LayerName As String)
		Dim theCol As ArrayList
		Dim layer As CVLayer = CvAnalysisManager.Instance.Layers.GetLayer(LayerName)
		Select Case ElementType
			Case ecv_ElementType.Attribute
				theCol = layer.GetAttributes
			Case ecv_ElementType.TagValue
				theCol = layer.GetTagValues
			Case Else
				Dim sMsg As String = "Method not allowed for Element type: " & ElementType
				Throw New AnalysisException(sMsg, CVErrorLevel.Warning)
		End Select
		DeleteIt(Name, theCol)
	End Sub

	''' <summary>
	''' Ranges, alerts, values and links are cleaned while the element is still in the list, then it
	''' is removed and the event is raised; an unknown name is a silent no-op.
	''' </summary>
	Private Sub DeleteIt(ByVal Name As String, ByRef theCol As ArrayList)
		Dim iIndex As Integer = IndexOf(Name, theCol)
		If iIndex < 0 Then Exit Sub
		Dim theElement As ICVElement = CType(theCol(iIndex), ICVElement)
		CVRanges.Instance.DeleteRange(theElement)
		CVAlerts.Instance.DeleteLinkedAlerts(theElement)
		CVValues.Instance.DeleteValues(theElement)
		UnlinkIt(theElement)
		theCol.RemoveAt(iIndex)
		If Not _Events Is Nothing Then _Events.RaiseElementRemoved(theElement)
	End Sub

	''' <summary>
	''' Each dependent indicator or attribute has IsLinked cleared before all links of the element
	''' are removed; dependents of other types keep their flag.
	''' </summary>
	Private Sub UnlinkIt(ByVal Element As RenmeLix.CV2.Analysis.ICVElement)
		Dim theRefElement As ICVElement
		For Each theRefElement In CVLinks.Instance.GetLinkElements(Element, ecv_LinkType.Dependents)
			If theRefElement.Type = ecv_ElementType.Indicator Then
				CType(theRefElement, ICVIndicator).IsLinked = False
			ElseIf theRefElement.Type = ecv_ElementType.Attribute Then
				CType(theRefElement, ICVAttribute).IsLinked = False
			End If
		Next
		CVLinks.Instance.Unlink(Element, ecv_LinkType.All)
	End Sub

	''' <summary>
	''' GetElements returns a copy, but the element object is renamed in place, so the stored list
	''' sees the new name; uniqueness is checked only against elements of the same type.
	''' </summary>
	Public Sub RenameElement(ByVal Name As String, ByVal NewName As String, ByVal ElementType As ecv_ElementType)
		Dim theCol As ArrayList = GetElements(ElementType)
		RenameIt(Name, NewName, theCol)
	End Sub

	Public Sub RenameElement(ByVal Name As String, ByVal NewName As String, ByVal ElementType As ecv_ElementType, ByVal LayerName As String)
		Dim theCol As ArrayList = GetElements(ElementType, LayerName)
		RenameIt(Name, NewName, theCol)
	End Sub

	''' <summary>
	''' An identical name does nothing. A change of letter case only, such as "rate" to "Rate",
	''' skips cleaning and the uniqueness check so the element does not clash with itself; any other
	''' new name is cleaned and made unique.
	''' </summary>
	Private Sub RenameIt(ByVal Name As String, ByVal NewName As String, ByRef theCol As ArrayList)
		Dim iIndex As Integer = IndexOf(Name, theCol)
		If iIndex < 0 Then Exit Sub
		Dim theElement As ICVElement = CType(theCol(iIndex), ICVElement)
		If Name = NewName Then Exit Sub
		If Name.ToLower <> NewName.ToLower Then NewName = GetValidNewName(NewName, theCol)
		theElement.Name = NewName
		' This runs after the name is set because RepairFormulaReferences reads Element.Name as
		' the new name and takes the old one as a parameter.
		RepairFormulaReferences(theElement, Name)
		If TypeOf theElement Is ICVAttribute Then
			CType(theElement, ICVAttribute).FieldAlias = NewName
		End If
		' The event carries the old name alongside the renamed element.
		If Not _Events Is Nothing Then _Events.RaiseElementRenamed(Name, theElement)
	End Sub

	''' <summary>
	''' Scans every indicator and every attribute across all layers; the type is passed as a
	''' lowercase string, and the layer name is the element's own layer for attributes and empty
	''' otherwise.
	''' </summary>
	Private Sub RepairFormulaReferences(ByVal Element As RenmeLix.CV2.Analysis.ICVElement, ByVal OldName As String)
		Dim sName As String = Element.Name
		Dim sType As String = Element.Type.ToString.ToLower
		Dim sLayerName = ""
		If Element.Type = ecv_ElementType.Attribute Then sLayerName = CType(Element, ICVAttribute).Layer.Name
		Dim oformula As ICVFormula
		Dim theIndicator As ICVIndicator
		For Each theIndicator In GetElements(ecv_ElementType.Indicator)
			' This is a cheap case-insensitive pre-check. A formula whose text lacks OldName
			' in any letter case is skipped before any parsing.
			If theIndicator.FormulaString.ToLower.IndexOf(OldName.ToLower) < 0 Then Continue For
			oformula = theIndicator.Formula
			If oformula Is Nothing OrElse oformula.IsEmpty Then Continue For
			' Formulas for which RenameLookup returns False are left untouched and raise no event;
			' linked ones get the rewritten formatted text, and unlinked ones are reset.
			If Not CVFormulaInfo.RenameLookup(oformula, sType, OldName, sLayerName, sName, "") Then Continue For
			If theIndicator.IsLinked Then
				theIndicator.SetFormulaString(oformula.FormattedString)
			Else
				theIndicator.ResetFormula()
			End If
			If Not _Events Is Nothing Then _Events.RaiseElementChanged(theIndicator)
		Next

		Dim theAttribute As ICVAttribute
		For Each theAttribute In GetElements(ecv_ElementType.Attribute)
			If theAttribute.FormulaString.ToLower.IndexOf(OldName.ToLower) < 0 Then Continue For
			oformula = theAttribute.Formula
			If oformula Is Nothing OrElse oformula.IsEmpty Then Continue For
			' The last argument gives the layer of the attribute that owns the formula, where the
			' indicator loop passes an empty string.
			If Not CVFormulaInfo.RenameLookup(oformula, sType, OldName, sLayerName, sName, theAttribute.Layer.Name) Then Continue For
			If theAttribute.IsLinked Then
				theAttribute.SetFormulaString(oformula.FormattedString)
			Else
				theAttribute.ResetFormula()
			End If
			If Not _Events Is Nothing Then _Events.RaiseElementChanged(theAttribute)
		Next
	End Sub

	''' <summary>
	''' Skips an attribute named "shape" in any letter case, then relinks every unlinked formula
	''' whose lowercase text contains ":name ]"; for an element named "Rate" that text is ":rate ]".
	''' </summary>
	Private Sub HealReferencerFormulas(ByVal Element As RenmeLix.CV2.Analysis.ICVElement)
		If Element.Type = ecv_ElementType.Attribute AndAlso Element.Name.ToLower = "shape" Then Exit Sub
		Dim sText As String = ":" & Element.Name.ToLower & " ]"
		Dim sType As String = Element.Type.ToString
		Dim sLayerName As String = ""
		If Element.Type = ecv_ElementType.Attribute Then sLayerName = CType(Element, ICVAttribute).Layer.Name

		Dim theIndicator As ICVIndicator
		For Each theIndicator In _Indicators
			If theIndicator.IsLinked Then Continue For
			If theIndicator.FormulaString.ToLower.IndexOf(sText) < 0 Then Continue For
			theIndicator.LinkFormula()
		Next

		Dim theAttribute As ICVAttribute
		For Each theAttribute In GetElements(ecv_ElementType.Attribute)
			If theAttribute.IsLinked Then Continue For
			If theAttribute.FormulaString.ToLower.IndexOf(sText) < 0 Then Continue For
			theAttribute.LinkFormula()
		Next
	End Sub

End Class

#Region "Clever Classes get Elements by Type"

''' <summary>
''' Delegates to the CVElements it wraps; delete and rename return True whether or not the name
''' existed, since an unknown name is a no-op there.
''' </summary>
Public Class CVAssumptionsHelper
	Implements ICVAssumptionCollection
	Private _Elements As CVElements
	Public Sub New(ByVal Elements As CVElements)
		_Elements = Elements
	End Sub
	Public ReadOnly Property Assumption(ByVal Name As String) As ICVAssumption
		Get
			Return CType(_Elements.GetElement(Name, ecv_ElementType.Assumption), ICVAssumption)
		End Get
	End Property
	''' <summary>
	''' Each access builds a new list, so Count, GetEnumerator and CopyTo each work on their own
	''' snapshot.
	''' </summary>
	Public ReadOnly Property Assumptions() As System.Collections.ArrayList
		Get
			Return _Elements.GetElements(ecv_ElementType.Assumption)
		End Get
	End Property
	Public Function DeleteAssumption(ByVal Name As String) As Boolean Implements ICVAssumptionCollection.DeleteAssumption
		_Elements.DeleteElement(Name, ecv_ElementType.Assumption)
		Return True
	End Function
	Public Function NewAssumption(ByVal Name As String, ByVal RangeType As ecv_RangeType, Optional ByVal Fixed As Boolean = False, Optional ByVal Category As String = "", Optional ByVal Description As String = "", Optional ByVal Units As String = "") As RenmeLix.CV2.Analysis.ICVAssumption Implements ICVAssumptionCollection.NewAssumption
	End Function
	Public Function RenameAssumption(ByVal OldName As String, ByVal NewName As String) As Boolean Implements ICVAssumptionCollection.RenameAssumption
		_Elements.RenameElement(OldName, NewName, ecv_ElementType.Assumption)
		Return True
	End Function
	Public Function GetValidName(ByVal Name As String) As String Implements ICVAssumptionCollection.GetValidName
		Return _Elements.GetValidName(Name, ecv_ElementType.Assumption)
	End Function
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements ICVAssumptionCollection.GetEnumerator
		Return Me.Assumptions.GetEnumerator
	End Function
	Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICVAssumptionCollection.CopyTo
		Me.Assumptions.CopyTo(array, index)
	End Sub
	Public ReadOnly Property Count() As Integer Implements ICVAssumptionCollection.Count
		Get
			Return Me.Assumptions.Count
		End Get
	End Property
	Public ReadOnly Property IsSynchronized() As Boolean Implements ICVAssumptionCollection.IsSynchronized
		Get
			Return True
		End Get
	End Property
	''' <summary>
	''' The helper object itself serves as SyncRoot, distinct from the SyncRoot of the stored list.
	''' </summary>
	Public ReadOnly Property SyncRoot() As Object Implements ICVAssumptionCollection.SyncRoot
		Get
			Return Me
		End Get
	End Property
	''' <summary>
	''' Adds straight to the stored list, skipping items already contained, with no name cleaning or
	''' uniqueness check.
	''' </summary>
	Public Sub Add(ByVal Item As Object) Implements ICVAssumptionCollection.Add
		If Not _Elements.Assumptions.Contains(Item) Then
			Me._Elements.Assumptions.Add(Item)
		End If
	End Sub
	Public Function GetByID(ByVal ID As System.Guid) As ICVAssumption Implements ICVAssumptionCollection.GetByID
		Return CType(_Elements.GetElement(ID, ecv_ElementType.Assumption), ICVAssumption)
	End Function
End Class

''' <summary>
''' Same delegation pattern as the assumptions helper, fixed to the Indicator type.
''' </summary>
Public Class CVIndicatorsHelper
	Implements ICVIndicatorCollection
	Private _Elements As CVElements
	Public Sub New(ByVal Elements As CVElements)
		_Elements = Elements
	End Sub
	Public Function GetValidName(ByVal Name As String) As String Implements ICVIndicatorCollection.GetValidName
		Return _Elements.GetValidName(Name, ecv_ElementType.Indicator)
	End Function
	Public Function DeleteIndicator(ByVal Name As String) As Boolean Implements ICVIndicatorCollection.DeleteIndicator
		_Elements.DeleteElement(Name, ecv_ElementType.Indicator)
		Return True
	End Function
	Public ReadOnly Property Indicator(ByVal Name As String) As ICVIndicator
		Get
			Return CType(_Elements.GetElement(Name, ecv_ElementType.Indicator), ICVIndicator)
		End Get
	End Property
	Public ReadOnly Property Indicators() As System.Collections.ArrayList
		Get
			Return _Elements.GetElements(ecv_ElementType.Indicator)
		End Get
	End Property
	Public Function NewIndicator(ByVal Name As String, Optional ByVal Category As String = "", Optional ByVal Description As String = "", Optional ByVal Units As String = "", Optional ByVal FormulaString As String = "") As RenmeLix.CV2.Analysis.ICVIndicator Implements ICVIndicatorCollection.NewIndicator
	End Function
	Public Function RenameIndicator(ByVal OldName As String, ByVal NewName As String) As Boolean Implements ICVIndicatorCollection.RenameIndicator
		_Elements.RenameElement(OldName, NewName, ecv_ElementType.Indicator)
		Return True
	End Function
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements ICVIndicatorCollection.GetEnumerator
		Return Me.Indicators.GetEnumerator
	End Function
	Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICVIndicatorCollection.CopyTo
		Me.Indicators.CopyTo(array, index)
	End Sub
	Public ReadOnly Property Count() As Integer Implements ICVIndicatorCollection.Count
		Get
			Return Me.Indicators.Count
		End Get
	End Property
	Public ReadOnly Property IsSynchronized() As Boolean Implements ICVIndicatorCollection.IsSynchronized
		Get
			Return True
		End Get
	End Property
	Public ReadOnly Property SyncRoot() As Object Implements ICVIndicatorCollection.SyncRoot
		Get
			Return Me
		End Get
	End Property
	Public Sub Add(ByVal Item As Object) Implements ICVIndicatorCollection.Add
		If Not _Elements.Indicators.Contains(Item) Then
			Me._Elements.Indicators.Add(Item)
		End If
	End Sub
	Public Function GetByID(ByVal ID As System.Guid) As ICVIndicator Implements ICVIndicatorCollection.GetByID
		Return CType(_Elements.GetElement(ID, ecv_ElementType.Indicator), ICVIndicator)
	End Function
End Class

''' <summary>
''' Covers attributes of every layer; Add always throws, and only the layer overload of GetValidName
''' cleans names and makes them unique, while the single-argument form returns the name unchanged.
''' </summary>
Public Class CVAttributesHelper
	Implements ICVAttributeCollection
	Private _Elements As CVElements
	Public Sub New(ByVal Elements As CVElements)
		_Elements = Elements
	End Sub
	Public ReadOnly Property Attributes() As System.Collections.ArrayList
		Get
			Return _Elements.GetElements(ecv_ElementType.Attribute)
		End Get
	End Property
	Public Function GetValidName(ByVal Name As String) As String Implements ICVCollection.GetValidName
		Return Name
	End Function
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements ICVAttributeCollection.GetEnumerator
		Return Me.Attributes.GetEnumerator
	End Function
	Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements ICVAttributeCollection.CopyTo
		Me.Attributes.CopyTo(array, index)
	End Sub
	Public ReadOnly Property Count() As Integer Implements ICVAttributeCollection.Count
		Get
			Return Me.Attributes.Count
		End Get
	End Property
	Public ReadOnly Property IsSynchronized() As Boolean Implements ICVAttributeCollection.IsSynchronized
		Get
			Return True
		End Get
	End Property
	Public ReadOnly Property SyncRoot() As Object Implements ICVAttributeCollection.SyncRoot
		Get
			Return Me
		End Get
	End Property
	Public Function GetValidName(ByVal Name As String, ByVal LayerName As String, Optional ByVal MaxLength As Integer = 0) As String Implements ICVAttributeCollection.GetValidName
		Return _Elements.GetValidName(Name, ecv_ElementType.Attribute, LayerName, MaxLength)
	End Function
	Public Sub Add(ByVal Item As Object) Implements ICVAttributeCollection.Add
		Throw New AnalysisException("Can't add an item to the attributes collection", CVErrorLevel.Warning)
	End Sub
	''' <summary>
	''' The ID is searched across the attributes of all layers.
	''' </summary>
	Public Function GetByID(ByVal ID As System.Guid) As ICVAttribute Implements ICVAttributeCollection.GetByID
		Return CType(_Elements.GetElement(ID, ecv_ElementType.Attribute), ICVAttribute)
	End Function

End Class


#End Region
