' Keeps the settings of one land-use modeling item (name, value type, value, units, category,
' description, length, decimals, and a parallel set for a totals field) and ties them to a
' matching attribute, and optionally a totals attribute, on a layer. Constructors fill the fields
' from another item, from explicit arguments or from an AttributeParams. Those bound to a layer
' then call Initialize, which finds attributes by name, drops any whose formula flag or data type
' does not fit, and exchanges description, category and units with them. After that, properties
' bind attributes lazily by stored ID or by name, read through to a bound attribute and write
' changes back to it. Items built without a layer are marked as template items and keep their
' settings locally. Value is validated against the value type or the bound attribute, and the
' result is cached until Value is set again.
#Region "Namespaces"

Imports RenmeLix.Analysis

#End Region

' Used exclusively with LUD Modeling Objects
Public Class ModelMetaItem
       Implements ICVLUDModelItem

       ''' <summary>
       ''' Every other constructor chains here first, so each starts from the declared field
       ''' defaults: value type Number, length 50, decimals 2, totals decimals 2, CanRename True,
       ''' Visible True and empty strings.
       ''' </summary>
       Public Sub New()
           MyBase.New()
       End Sub

       ''' <summary>
       ''' Copies another item with no layer constraint. The copy takes the source's own layer, and
       ''' if that is Nothing the copy becomes a template item.
       ''' </summary>
       Public Sub New(ByVal anLUDItem As ICVLUDModelItem)
           Me.New(anLUDItem, Nothing)
       End Sub

       ''' <summary>
       ''' When aLayer is given, the copy is pinned to that layer. It inherits the source's
       ''' attribute, with its units, category, description, length and decimals, only if the source
       ''' sits on that very layer instance. Otherwise those settings may come from Initialize or
       ''' from the source's fallback values further down.
       ''' </summary>
       Public Sub New(ByVal anLUDItem As ICVLUDModelItem, ByVal aLayer As ICVLayer)

           Me.New()

           ' The raw name goes straight into the backing field, so it is not passed through the
           ' layer's GetValidName at this point.
           _sAttrName = anLUDItem.Name

           If Not aLayer Is Nothing Then
               ' LUD Modeling Attributes are constrained to a given layer
               _Layer = aLayer

               ' Is compares object identity, so an equal but distinct layer object does not count
               ' as the same layer.
               If anLUDItem.Layer Is aLayer Then
                   If Not anLUDItem.Attribute Is Nothing Then
                       _Attribute = anLUDItem.Attribute
                       _sUnits = _Attribute.Units
                       _sCategory = _Attribute.Category
                       _sDescription = _Attribute.Description
                       _iLength = _Attribute.Length
                       _iDecimals = _Attribute.Decimals
                   End If
               End If
           Else
               ' Without a constraint the copy lives on whatever layer the source reports,
               ' possibly Nothing.
               _Layer = anLUDItem.Layer
           End If

           _ValueType = anLUDItem.ValueType
           _bFormulaBased = anLUDItem.IsFormulaBased
           ' Initialize runs before CanShift, the totals name and the fallback units, category and
           ' description are copied. It therefore sees an empty totals name and binds no totals
           ' attribute here. Any main attribute it finds by name is filled from its own
           ' description, category and units, unless those were already copied from the source
           ' attribute above, in which case they are written back to it.
           If Not _Layer Is Nothing Then
               _bIsTemplateItem = False
               Initialize(Layer.Analysis)
           Else
               _bIsTemplateItem = True
           End If

           _bIncludeInModel = anLUDItem.IncludeInModel

           ' The raw value is stored without going through the Value setter. The validation flag
           ' still holds its initial False, so the first read of Value validates this text.
           _sValue = anLUDItem.Value
           _ValueType = anLUDItem.ValueType

           _bCanShift = anLUDItem.CanShift

           ' The source's fallback settings are used only when no attribute was bound above or in
           ' Initialize. Empty strings never overwrite, a length counts only from 1 to 255, and
           ' decimals count only from 0 up; for example, a source length of 300 leaves the default
           ' 50.
           If _Attribute Is Nothing Then
               If anLUDItem.Units <> "" Then
                   _sUnits = anLUDItem.Units
               End If
               If anLUDItem.Category <> "" Then
                   _sCategory = anLUDItem.Category
               End If
               If anLUDItem.Description <> "" Then
                   _sDescription = anLUDItem.Description
               End If
               If (anLUDItem.Length > 0) AndAlso (anLUDItem.Length < 256) Then
                   _iLength = anLUDItem.Length
               End If
               If anLUDItem.Decimals >= 0 Then
                   _iDecimals = anLUDItem.Decimals
               End If
           End If

           ' A shiftable item always gets a totals name generated from its current Name through
           ' the resource loader, ignoring the source's totals name. A non-shiftable item keeps
           ' the source's totals name when that is not empty.
           If _bCanShift Then
               _sTotalsName = LUDResourceLoader.CreateString("str_DerivedAttributeName", New String() {Name})
           ElseIf (Not _bCanShift) AndAlso (anLUDItem.TotalsName <> "") Then
               _sTotalsName = anLUDItem.TotalsName
           End If

           ' The source's totals attribute is reused only when it belongs to this item's layer
           ' instance. Because the next branch is an ElseIf, a source totals attribute on some
           ' other layer also means none of the source's fallback totals units, decimals, category
           ' or description are copied.
           If Not anLUDItem.TotalsAttribute Is Nothing Then
               If anLUDItem.TotalsAttribute.Layer Is Layer Then
                   If Not Layer Is Nothing Then
                       _TotalsAttribute = anLUDItem.TotalsAttribute
                       _sTotalsUnits = _TotalsAttribute.Units
                       _iTotalsDecimals = _TotalsAttribute.Decimals
                       _sTotalsCategory = _TotalsAttribute.Category
                       _sTotalsDescription = _TotalsAttribute.Description
                   End If
               End If
           ElseIf _sTotalsName <> "" Then
               ' The fallback totals settings are copied only when a totals name is in place,
               ' under the same empty-string and non-negative rules as the main settings.
               If anLUDItem.TotalsUnits <> "" Then
                   _sTotalsUnits = anLUDItem.TotalsUnits
               End If
               If anLUDItem.TotalsDecimals >= 0 Then
                   _iTotalsDecimals = anLUDItem.TotalsDecimals
               End If
               If anLUDItem.TotalsCategory <> "" Then
                   _sTotalsCategory = anLUDItem.TotalsCategory
               End If
               If anLUDItem.TotalsDescription <> "" Then
                   _sTotalsDescription = anLUDItem.TotalsDescription
               End If
           End If

       End Sub

       ''' <summary>
       ''' This overload and the shorter ones after it each forward to the full layer-bound
       ''' constructor. Every omitted argument gets a fixed default: empty strings for text, 2 for
       ''' decimals and totals decimals, 50 for length, True for CanShift and False for
       ''' IncludeInModel.
       ''' </summary>
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer, ByVal sTotalsCategory As String)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, sTotalsName, sTotalsUnits, iTotalsDecimals, sTotalsCategory, "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, sTotalsName, sTotalsUnits, iTotalsDecimals, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String, ByVal sTotalsUnits As String)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, sTotalsName, sTotalsUnits, 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, sTotalsName, "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String)
           ' Leaving out bCanShift makes the item shiftable, so its totals name is generated from
           ' Name rather than taken from arguments.
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, True, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, "", True, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, sValue, "", "", True, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, bIncludeInModel, "", "", "", True, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean)
           Me.New(sAttrName, aLayer, aValueType, bFormulaBased, False, "", "", "", True, 50, 2, "", "", "", 2, "", "")
       End Sub

       ''' <summary>
       ''' Full layer-bound constructor. aLayer must not be Nothing, because Initialize is reached
       ''' through Layer.Analysis. sTotalsName must not be Nothing when bCanShift is False, because
       ''' it is trimmed.
       ''' </summary>
       Public Sub New(ByVal sAttrName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer, ByVal sTotalsCategory As String, ByVal sTotalsDescription As String)
           Me.New()
           _sAttrName = sAttrName
           _Layer = aLayer
           _ValueType = aValueType
           _bFormulaBased = bFormulaBased
           _bIncludeInModel = bIncludeInModel

           _bCanShift = bCanShift

           ' Name is read after _Layer is set, so the generated totals name is built from the Name
           ' getter's result, which already consults the layer and any attribute it binds.
           If _bCanShift Then
               _sTotalsName = LUDResourceLoader.CreateString("str_DerivedAttributeName", New String() {Name})
           ElseIf (Not _bCanShift) AndAlso (sTotalsName.Trim <> "") Then
               _sTotalsName = sTotalsName.Trim
           End If

           ' Going through the Value setter trims the value and clears the validation flag.
           Value = sValue
           ' By now CanShift and the totals name are set, so Initialize can bind both the main and
           ' the totals attribute. The local units, category and description are still empty at
           ' this point, so a bound attribute supplies its own values and the matching arguments
           ' below are skipped.
           Initialize(Layer.Analysis)

           ' The arguments fill in the settings only for an item left unbound. Text is trimmed and
           ' empty text is ignored; lengths are kept only from 1 to 255 and decimals only from 0
           ' up.
           If _Attribute Is Nothing Then
               If sUnits <> "" Then
                   _sUnits = sUnits.Trim
               End If
               If sCategory <> "" Then
                   _sCategory = sCategory.Trim
               End If
               If sDescription <> "" Then
                   _sDescription = sDescription.Trim
               End If

               If (iLength > 0) AndAlso (iLength < 256) Then
                   _iLength = iLength
               End If
               If iDecimals >= 0 Then
                   _iDecimals = iDecimals
               End If

           End If

           ' The same rule applies to the totals settings when no totals attribute was bound; for
           ' example, an iTotalsDecimals of -1 keeps the default 2.
           If _TotalsAttribute Is Nothing Then
               If sTotalsUnits <> "" Then
                   _sTotalsUnits = sTotalsUnits.Trim
               End If
               If sTotalsCategory <> "" Then
                   _sTotalsCategory = sTotalsCategory.Trim
               End If
               If sTotalsDescription <> "" Then
                   _sTotalsDescription = sTotalsDescription.Trim
               End If
               If iTotalsDecimals >= 0 Then
                   _iTotalsDecimals = iTotalsDecimals
               End If
           End If

       End Sub

       ''' <summary>
       ''' Builds a layer item from an AttributeParams and includes it in the model by default.
       ''' </summary>
       Public Sub New(ByVal aParam As AttributeParams, ByVal aLayer As ICVLayer)
           Me.New(aParam, aLayer, True)
       End Sub
       ''' <summary>
       ''' aLayer must not be Nothing, because Initialize is reached through Layer.Analysis. Unlike
       ''' the argument constructors, this one also copies the params' category and description into
       ''' the totals category and description, so an unbound item's totals share them.
       ''' </summary>
       Public Sub New(ByVal aParam As AttributeParams, ByVal aLayer As ICVLayer, ByVal bInclude As Boolean)
           Me.New()

           _sAttrName = aParam.Name
           _Layer = aLayer
           _ValueType = aParam.ValueType
           _bFormulaBased = aParam.IsFormulaBased
           _bIncludeInModel = bInclude
           _bCanShift = aParam.CanShift

           ' Shiftable items get a generated totals name; otherwise the params' totals name is
           ' used when it is not empty.
           If _bCanShift Then
               _sTotalsName = LUDResourceLoader.CreateString("str_DerivedAttributeName", New String() {Name})
           ElseIf (Not _bCanShift) AndAlso (aParam.TotalsName <> "") Then
               _sTotalsName = aParam.TotalsName
           End If

           ' Runs before any params units, category or description are stored, so a bound
           ' attribute keeps and supplies its own values.
           Initialize(Layer.Analysis)

           If _Attribute Is Nothing Then
               If aParam.Units <> "" Then
                   _sUnits = aParam.Units
               End If
               If aParam.Category <> "" Then
                   _sCategory = aParam.Category
                   _sTotalsCategory = _sCategory
               End If
               If aParam.Description <> "" Then
                   _sDescription = aParam.Description
                   _sTotalsDescription = _sDescription
               End If

               If (aParam.Length > 0) AndAlso (aParam.Length < 256) Then
                   _iLength = aParam.Length
               End If
               If aParam.Decimals >= 0 Then
                   _iDecimals = aParam.Decimals
               End If

           End If

           ' Totals units and decimals come from the params only when Initialize bound no totals
           ' attribute. The params' own totals category and description are not read here.
           If _TotalsAttribute Is Nothing Then
               If aParam.TotalsUnits <> "" Then
                   _sTotalsUnits = aParam.TotalsUnits
               End If
               If aParam.TotalsDecimals >= 0 Then
                   _iTotalsDecimals = aParam.TotalsDecimals
               End If
           End If

       End Sub

       ''' <summary>
       ''' These overloads mirror the layer-bound ones without a layer, forwarding to the full
       ''' template constructor with the same defaults.
       ''' </summary>
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer, ByVal sTotalsCategory As String)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, sTotalsName, sTotalsUnits, iTotalsDecimals, sTotalsCategory, "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, sTotalsName, sTotalsUnits, iTotalsDecimals, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String, ByVal sTotalsUnits As String)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, sTotalsName, sTotalsUnits, 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, sTotalsName, "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, sCategory, True, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, sUnits, "", True, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, sValue, "", "", True, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean)
           Me.New(sAttrName, aValueType, bFormulaBased, bIncludeInModel, "", "", "", True, 50, 2, "", "", "", 2, "", "")
       End Sub
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean)
           Me.New(sAttrName, aValueType, bFormulaBased, False, "", "", "", True, 50, 2, "", "", "", 2, "", "")
       End Sub
       ''' <summary>
       ''' Full template constructor. No layer is set and Initialize is never called, so every
       ''' argument is applied directly under the usual rules: trimmed text, empty text ignored,
       ''' length 1 to 255, decimals 0 and up. sTotalsName must not be Nothing when bCanShift is
       ''' False.
       ''' </summary>
       Public Sub New(ByVal sAttrName As String, ByVal aValueType As ecv_ValueType, ByVal bFormulaBased As Boolean, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer, ByVal sTotalsCategory As String, ByVal sTotalsDescription As String)
           Me.New()
           _sAttrName = sAttrName
           _ValueType = aValueType
           _bFormulaBased = bFormulaBased
           _bIncludeInModel = bIncludeInModel
           ' Marking the item as a template makes a later call to Initialize skip binding the main
           ' attribute by name.
           _bIsTemplateItem = True

           _bCanShift = bCanShift

           Value = sValue

           If sUnits <> "" Then
               _sUnits = sUnits.Trim
           End If
           If sCategory <> "" Then
               _sCategory = sCategory.Trim
           End If
           If sDescription <> "" Then
               _sDescription = sDescription.Trim
           End If

           If (iLength > 0) AndAlso (iLength < 256) Then
               _iLength = iLength
           End If
           If iDecimals >= 0 Then
               _iDecimals = iDecimals
           End If

           ' With no layer and no attribute, the Name getter returns the stored name unchanged, so
           ' the generated totals name is built from sAttrName exactly as given.
           If _bCanShift Then
               _sTotalsName = LUDResourceLoader.CreateString("str_DerivedAttributeName", New String() {Name})
           ElseIf (Not _bCanShift) AndAlso (sTotalsName.Trim <> "") Then
               _sTotalsName = sTotalsName.Trim
           End If

           If sTotalsUnits <> "" Then
               _sTotalsUnits = sTotalsUnits.Trim
           End If
           If iTotalsDecimals >= 0 Then
               _iTotalsDecimals = iTotalsDecimals
           End If
           If sTotalsCategory <> "" Then
               _sTotalsCategory = sTotalsCategory.Trim
           End If
           If sTotalsDescription <> "" Then
               _sTotalsDescription = sTotalsDescription.Trim
           End If

       End Sub

       ''' <summary>
       ''' Template item from params, included in the model by default.
       ''' </summary>
       Public Sub New(ByVal aParam As AttributeParams)
           Me.New(aParam, True)
       End Sub
       ''' <summary>
       ''' CanShift is forced to False here, and the totals name follows a different rule from the
       ''' other constructors: it is generated from Name whenever the params give no totals name,
       ''' and taken from the params otherwise. Category and description also seed the totals
       ''' category and description.
       ''' </summary>
       Public Sub New(ByVal aParam As AttributeParams, ByVal bInclude As Boolean)
           Me.New()

           _sAttrName = aParam.Name
           _ValueType = aParam.ValueType
           _bFormulaBased = aParam.IsFormulaBased
           _bIncludeInModel = bInclude
           _bIsTemplateItem = True
           _bCanShift = False

           If aParam.Units <> "" Then
               _sUnits = aParam.Units
           End If
           If aParam.Category <> "" Then
               _sCategory = aParam.Category
               _sTotalsCategory = _sCategory
           End If
           If aParam.Description <> "" Then
               _sDescription = aParam.Description
               _sTotalsDescription = _sDescription
           End If

           If (aParam.Length > 0) AndAlso (aParam.Length < 256) Then
               _iLength = aParam.Length
           End If
           If aParam.Decimals >= 0 Then
               _iDecimals = aParam.Decimals
           End If

           If aParam.TotalsName = "" Then
               _sTotalsName = LUDResourceLoader.CreateString("str_DerivedAttributeName", New String() {Name})
           Else
               _sTotalsName = aParam.TotalsName
           End If

           If aParam.TotalsUnits <> "" Then
               _sTotalsUnits = aParam.TotalsUnits
           End If
           If aParam.TotalsDecimals >= 0 Then
               _iTotalsDecimals = aParam.TotalsDecimals
           End If

       End Sub

       ''' <summary>
       ''' Stores the analysis and binds attributes by name. The main attribute is looked up only
       ''' for a non-template item with a layer and a non-empty Name. It is dropped if its formula
       ''' flag differs from IsFormulaBased, or if its data type maps to a different value type.
       ''' Once an attribute is bound, length and decimals always come from it. For description,
       ''' category and units, a non-empty local value is written to the attribute and an empty one
       ''' is filled from it.
       ''' </summary>
       Public Sub Initialize(ByVal anAnalysis As ICVAnalysis)

           _Analysis = anAnalysis

           ' Validate Attribute value Type
           Dim aValueType As ecv_ValueType = Nothing

           If Not IsTemplateItem Then
               If Not Layer Is Nothing Then
                   If Name <> "" Then
                       If Layer.Attributes.Contains(Name) Then
                           ' Reading Name may already have bound an attribute lazily through the
                           ' Attribute getter; this lookup replaces that binding before the checks
                           ' below.
                           _Attribute = Layer.Attributes.Item(Name)

                           If Attribute.HasFormula <> IsFormulaBased Then
                               _Attribute = Nothing
                           End If

                           If Not Attribute Is Nothing Then
                               ' Numeric field types map to Boolean when the attribute is flagged
                               ' boolean and to Number otherwise, String maps to String, and any
                               ' other type leaves the enum default. For example, an Integer
                               ' attribute flagged boolean yields Boolean, so an item whose
                               ' ValueType is Number drops it.
                               Select Case Attribute.DataType
                                   Case ecv_FieldType.SmallInteger, ecv_FieldType.Integer, ecv_FieldType.Single, ecv_FieldType.Double
                                       ' Need to make sure this is not a boolean value
                                       If Attribute.IsBoolean Then
                                           aValueType = ecv_ValueType.Boolean
                                       Else
                                           aValueType = ecv_ValueType.Number
                                       End If
                                   Case ecv_FieldType.String
                                       aValueType = ecv_ValueType.String
                                   Case Else
                                       aValueType = Nothing
                               End Select

                               If aValueType <> ValueType Then
                                   _Attribute = Nothing
                               End If
                           End If
                       End If
                   End If
               End If
           End If

           ' This sync also runs when an attribute was bound before this call, such as by a copy
           ' constructor, even if the lookup above was skipped.
           If Not _Attribute Is Nothing Then
               _iLength = _Attribute.Length
               _iDecimals = _Attribute.Decimals

               ' If a new description is set, re-set the Attribute description
               ' If not, get the Attribute's description & set on the ModelMetaItem
               If _sDescription <> "" Then
                   _Attribute.Description = _sDescription
               Else
                   _sDescription = _Attribute.Description
               End If

               ' If new Category is set, re-set the Attribute Category
               ' If not, get the Attribute's Category & set on the ModelMetaItem
               If _sCategory <> "" Then
                   ' A category is registered in the analysis before it is assigned to the
                   ' attribute. Analysis must be reachable here, falling back to the attribute's
                   ' own analysis when none was passed in.
                   If Not Analysis.Categories.Contains(_sCategory) Then
                       Analysis.Categories.NewCategory(_sCategory)
                   End If
                   _Attribute.Category = _sCategory
               Else
                   _sCategory = _Attribute.Category
               End If

               ' If new Units are set, re-set the Attribute Units
               ' If not, get the Attribute's Units & set on the ModelMetaItem
               If _sUnits <> "" Then
                   _Attribute.Units = _sUnits
               Else
                   _sUnits = _Attribute.Units
               End If

           End If

           ' The totals attribute is looked up by TotalsName whether or not the item is a
           ' template, needing only a layer and a non-empty name. For an unbound shiftable item,
           ' TotalsName is the generated name.
           If Not Layer Is Nothing Then
               If TotalsName <> "" Then
                   If Layer.Attributes.Contains(TotalsName) Then
                       _TotalsAttribute = Layer.Attributes.Item(TotalsName)

                       If Not TotalsAttribute Is Nothing Then
                           ' aValueType still holds the result of the main check, so it is reset
                           ' before the totals mapping.
                           aValueType = Nothing
                           Select Case TotalsAttribute.DataType
                               Case ecv_FieldType.SmallInteger, ecv_FieldType.Integer, ecv_FieldType.Single, ecv_FieldType.Double
                                   ' Need to make sure this is not a boolean value
                                   If TotalsAttribute.IsBoolean Then
                                       aValueType = ecv_ValueType.Boolean
                                   Else
                                       aValueType = ecv_ValueType.Number
                                   End If
                               Case ecv_FieldType.String
                                   aValueType = ecv_ValueType.String
                               Case Else
                                   aValueType = Nothing
                           End Select

                           ' A totals attribute is kept only when it maps to Number, whatever the
                           ' item's own ValueType is. A String field or a boolean-flagged numeric
                           ' field is dropped.
                           If aValueType <> ecv_ValueType.Number Then
                               _TotalsAttribute = Nothing
                           End If
                       End If
                   End If
               End If
           End If

           ' Same sync as for the main attribute, except that only decimals are taken over; no
           ' totals length is tracked.
           If Not _TotalsAttribute Is Nothing Then
               _iTotalsDecimals = _TotalsAttribute.Decimals

               ' If a new description is set, re-set the Attribute description
               ' If not, get the Attribute's description & set on the ModelMetaItem
               If _sTotalsDescription <> "" Then
                   _TotalsAttribute.Description = _sTotalsDescription
               Else
                   _sTotalsDescription = _TotalsAttribute.Description
               End If

               ' If new Category is set, re-set the Attribute Category
               ' If not, get the Attribute's Category & set on the ModelMetaItem
               If _sTotalsCategory <> "" Then
                   If Not Analysis.Categories.Contains(_sTotalsCategory) Then
                       Analysis.Categories.NewCategory(_sTotalsCategory)
                   End If
                   _TotalsAttribute.Category = _sTotalsCategory
               Else
                   _sTotalsCategory = _TotalsAttribute.Category
               End If

               ' If new Units are set, re-set the Attribute Units
               ' If not, get the Attribute's Units & set on the ModelMetaItem
               If _sTotalsUnits <> "" Then
                   _TotalsAttribute.Units = _sTotalsUnits
               Else
                   _sTotalsUnits = _TotalsAttribute.Units
               End If

           End If

       End Sub

#Region "Properties"

       ''' <summary>
       ''' The getter returns the bound attribute's ID (also caching it in _AttrID), else the cached
       ''' ID if it is set, else an empty string.
       ''' </summary>
       Public Property AttributeID() As String Implements ICVLUDModelItem.AttributeID
           Get
               Dim sID As String = ""
               If Not Attribute Is Nothing Then
                   sID = Attribute.ID.ToString
                   _AttrID = Attribute.ID

               ElseIf (Attribute Is Nothing) AndAlso _
                   (_AttrID <> System.Guid.Empty) Then
                   sID = _AttrID.ToString
               End If
               Return sID
           End Get
           Set(ByVal value As String)
               ' The value is trimmed, so it must not be Nothing. Text that does not parse as a
               ' Guid leaves Guid.Empty, because the constructor's exception is swallowed; for
               ' example, "abc" clears the stored ID.
               Dim sVal As String = value.Trim()
               Dim aGuid As System.Guid = New System.Guid()
               Try
                   aGuid = New System.Guid(sVal)
               Catch
                   ' AttributeID should be set to default if not a valid Guid
               End Try
               _AttrID = aGuid

               ' When the new ID names a different attribute from the bound one, the binding is
               ' dropped, so the Attribute getter rebinds by this ID on its next read. An empty ID
               ' never unbinds.
               If (Not Layer Is Nothing AndAlso _
                  _AttrID <> System.Guid.Empty) AndAlso _
                  Not _Attribute Is Nothing Then
                   If _Attribute.ID <> _AttrID Then
                       _Attribute = Nothing
                   End If
               End If
           End Set
       End Property

       ''' <summary>
       ''' Changing this affects the TotalsName getter, which regenerates the name from Name for an
       ''' unbound shiftable item.
       ''' </summary>
       Public Property CanShift() As Boolean Implements ICVLUDModelItem.CanShift
           Get
               Return _bCanShift
           End Get
           Set(ByVal value As Boolean)
               _bCanShift = value
           End Set
       End Property

       ''' <summary>
       ''' Reading through a bound attribute also registers its category in the analysis when it is
       ''' missing, so this getter can add categories.
       ''' </summary>
       Public Property Category() As String Implements ICVLUDModelItem.Category
           Get
               If Not Attribute Is Nothing Then
                   _sCategory = Attribute.Category
                   If (Not Analysis Is Nothing) AndAlso _
                       Not Analysis.Categories.Contains(_sCategory) Then
                       Analysis.Categories.NewCategory(_sCategory)
                   End If
               End If
               Return _sCategory
           End Get
           Set(ByVal value As String)
               ' Blank or whitespace-only input is ignored, leaving the old category. The category
               ' is registered, and written to a bound attribute, only when an analysis is
               ' reachable.
               If value.Trim <> "" Then
                   _sCategory = value.Trim
                   If Not Analysis Is Nothing Then
                       If Not Analysis.Categories.Contains(_sCategory) Then
                           Analysis.Categories.NewCategory(_sCategory)
                       End If

                       If Not Attribute Is Nothing Then
                           Attribute.Category = _sCategory
                       End If
                   End If
               End If
           End Set
       End Property

       ''' <summary>
       ''' Decimals follow a bound attribute. The setter is ignored while an attribute is bound, and
       ''' negative values are ignored; for example, -1 leaves the current value.
       ''' </summary>
       Public Property Decimals() As Integer Implements ICVLUDModelItem.Decimals
           Get
               If Not Attribute Is Nothing Then
                   _iDecimals = Attribute.Decimals
               End If
               Return _iDecimals
           End Get
           Set(ByVal value As Integer)
               If Attribute Is Nothing Then
                   If (value >= 0) Then
                       _iDecimals = value
                   End If
               End If
           End Set
       End Property

       ''' <summary>
       ''' Unlike the Category setter, this setter stores any value, including an empty or untrimmed
       ''' one, and writes it to a bound attribute.
       ''' </summary>
       Public Property Description() As String Implements ICVLUDModelItem.Description
           Get
               If Not Attribute Is Nothing Then
                   _sDescription = Attribute.Description
               End If
               Return _sDescription
           End Get
           Set(ByVal value As String)
               _sDescription = value

               If Not Attribute Is Nothing Then
                   Attribute.Description = _sDescription
               End If
           End Set
       End Property

       Public Property IncludeInModel() As Boolean Implements ICVLUDModelItem.IncludeInModel
           Get
               Return _bIncludeInModel
           End Get
           Set(ByVal value As Boolean)
               _bIncludeInModel = value
           End Set
       End Property

       ''' <summary>
       ''' This flag decides which attributes Initialize, ResetAttribute and AttributeExists accept,
       ''' because their formula flag must match it. A formula-based item's Value always reads as
       ''' empty.
       ''' </summary>
       Public Property IsFormulaBased() As Boolean Implements ICVLUDModelItem.IsFormulaBased
           Get
               Return _bFormulaBased
           End Get
           Set(ByVal value As Boolean)
               _bFormulaBased = value
           End Set
       End Property

       ''' <summary>
       ''' Within this class only Initialize reads this flag, where it skips binding the main
       ''' attribute by name.
       ''' </summary>
       Public Property IsTemplateItem() As Boolean Implements ICVLUDModelItem.IsTemplateItem
           Get
               Return _bIsTemplateItem
           End Get
           Set(ByVal value As Boolean)
               _bIsTemplateItem = value
           End Set
       End Property

       ''' <summary>
       ''' The getter returns the held layer's ID (also caching it in _LayerID), else the cached ID
       ''' if it is set, else an empty string.
       ''' </summary>
       Public Property LayerID() As String Implements ICVLUDModelItem.LayerID
           Get
               Dim sID As String = ""
               If Not Layer Is Nothing Then
                   sID = Layer.ID.ToString
                   _LayerID = Layer.ID
               ElseIf (Layer Is Nothing) AndAlso _
                   (_LayerID <> System.Guid.Empty) Then
                   sID = _LayerID.ToString
               End If
               Return sID
           End Get
           Set(ByVal value As String)
               ' Parses the same way as the AttributeID setter. A non-empty ID that differs from
               ' the held layer's ID drops the layer reference. The Layer getter then resolves a
               ' layer again, first from a bound attribute and then by this ID through the
               ' analysis.
               Dim sVal As String = value.Trim()
               Dim aGuid As System.Guid = New System.Guid()
               Try
                   aGuid = New System.Guid(sVal)
               Catch
                   ' LayerID should be set to default if not a valid Guid
               End Try
               _LayerID = aGuid

               If (Not _Layer Is Nothing AndAlso _
                  _LayerID <> System.Guid.Empty) Then
                   If _Layer.ID <> _LayerID Then
                       _Layer = Nothing
                   End If
               End If
           End Set
       End Property

       ''' <summary>
       ''' Length follows a bound attribute. The setter is ignored while an attribute is bound, and
       ''' values outside 1 to 255 are ignored; for example, 0 or 256 leave the current length.
       ''' </summary>
       Public Property Length() As Integer Implements ICVLUDModelItem.Length
           Get
               If Not Attribute Is Nothing Then
                   _iLength = Attribute.Length
               End If
               Return _iLength
           End Get
           Set(ByVal value As Integer)
               If Attribute Is Nothing Then
                   If (value > 0) AndAlso (value < 256) Then
                       _iLength = value
                   End If
               End If
           End Set
       End Property

       ''' <summary>
       ''' With a bound attribute, the attribute's name wins and replaces the stored name.
       ''' Otherwise, with a layer, the stored name is passed through the layer's GetValidName and
       ''' the result is kept. Reading Name can therefore change the stored name, and it can also
       ''' trigger lazy binding through Attribute.
       ''' </summary>
       Public Property Name() As String Implements ICVLUDModelItem.Name
           Get
               Dim sReturn As String = Nothing

               If Attribute Is Nothing Then
                   If Not Layer Is Nothing Then
                       _sAttrName = Layer.Attributes.GetValidName(_sAttrName, 0)
                   End If
                   sReturn = _sAttrName
               Else
                   sReturn = Attribute.Name
                   _sAttrName = sReturn
               End If
               Return _sAttrName
           End Get
           Set(ByVal value As String)
               ' If renaming the item, check to see that the new name is still valid
               _sAttrName = value.Trim

               ' The setter trims the value and, when a layer is set, passes the result through
               ' GetValidName.
               If Not Layer Is Nothing Then
                   _sAttrName = Layer.Attributes.GetValidName(_sAttrName, 0)
               End If

           End Set
       End Property

       ''' <summary>
       ''' The getter returns the bound totals attribute's ID (also caching it), else the cached
       ''' totals ID if it is set, else an empty string.
       ''' </summary>
       Public Property TotalsAttributeID() As String Implements ICVLUDModelItem.TotalsAttributeID
           Get
               Dim sID As String = ""

               If Not TotalsAttribute Is Nothing Then
                   _TotalsAttrID = TotalsAttribute.ID
                   sID = _TotalsAttrID.ToString

               ElseIf (TotalsAttribute Is Nothing) AndAlso (_TotalsAttrID <> System.Guid.Empty) Then
                   sID = _TotalsAttrID.ToString
               End If

               Return sID

           End Get
           Set(ByVal value As String)
               ' Same parsing and unbinding rules as the AttributeID setter, applied to the totals
               ' attribute.
               Dim sVal As String = value.Trim()
               Dim aGuid As System.Guid = New System.Guid()
               Try
                   aGuid = New System.Guid(sVal)
               Catch
                   ' TotalsAttributeID should be set to default if not a valid Guid
               End Try
               _TotalsAttrID = aGuid

               If (Not Layer Is Nothing AndAlso _
                  _TotalsAttrID <> System.Guid.Empty) AndAlso _
                  Not _TotalsAttribute Is Nothing Then
                   If _TotalsAttribute.ID <> _TotalsAttrID Then
                       _TotalsAttribute = Nothing
                   End If
               End If
           End Set
       End Property

       ''' <summary>
       ''' Mirrors Category for the totals attribute, including registering a missing category in
       ''' the analysis on read.
       ''' </summary>
       Public Property TotalsCategory() As String Implements ICVLUDModelItem.TotalsCategory
           Get
               If Not TotalsAttribute Is Nothing Then
                   _sTotalsCategory = TotalsAttribute.Category
                   If (Not Analysis Is Nothing) AndAlso _
                       Not Analysis.Categories.Contains(_sTotalsCategory) Then
                       Analysis.Categories.NewCategory(_sTotalsCategory)
                   End If
               End If
               Return _sTotalsCategory
           End Get
           Set(ByVal value As String)
               If value.Trim <> "" Then
                   _sTotalsCategory = value.Trim
                   If Not Analysis Is Nothing Then
                       If Not Analysis.Categories.Contains(_sTotalsCategory) Then
                           Analysis.Categories.NewCategory(_sTotalsCategory)
                       End If

                       If Not TotalsAttribute Is Nothing Then
                           TotalsAttribute.Category = _sTotalsCategory
                       End If
                   End If
               End If
           End Set
       End Property

       ''' <summary>
       ''' Mirrors Decimals: the setter is ignored while a totals attribute is bound, and negative
       ''' values are ignored.
       ''' </summary>
       Public Property TotalsDecimals() As Integer Implements ICVLUDModelItem.TotalsDecimals
           Get
               If Not TotalsAttribute Is Nothing Then
                   _iTotalsDecimals = TotalsAttribute.Decimals
               End If
               Return _iTotalsDecimals
           End Get
           Set(ByVal value As Integer)
               If TotalsAttribute Is Nothing Then
                   If (value >= 0) Then
                       _iTotalsDecimals = value
                   End If
               End If
           End Set
       End Property

       ''' <summary>
       ''' Mirrors Description: any value is stored and pushed to a bound totals attribute.
       ''' </summary>
       Public Property TotalsDescription() As String Implements ICVLUDModelItem.TotalsDescription
           Get
               If Not TotalsAttribute Is Nothing Then
                   _sTotalsDescription = TotalsAttribute.Description
               End If
               Return _sTotalsDescription
           End Get
           Set(ByVal value As String)
               _sTotalsDescription = value

               If Not TotalsAttribute Is Nothing Then
                   TotalsAttribute.Description = _sTotalsDescription
               End If
           End Set
       End Property

       ''' <summary>
       ''' A bound totals attribute's name wins. An unbound shiftable item regenerates the name from
       ''' the current Name on every read, so renaming the item renames its totals. Otherwise the
       ''' stored name is returned.
       ''' </summary>
       Public Property TotalsName() As String Implements ICVLUDModelItem.TotalsName
           Get
               If _TotalsAttribute Is Nothing Then
                   If CanShift Then
                       _sTotalsName = LUDResourceLoader.CreateString("str_DerivedAttributeName", New String() {Name})
                   End If
               Else
                   _sTotalsName = _TotalsAttribute.Name
               End If
               Return _sTotalsName
           End Get
           Set(ByVal value As String)
               ' The setter trims the value and validates it against the layer. For an unbound
               ' shiftable item, however, the next read replaces what was set here.
               _sTotalsName = value.Trim

               If Not Layer Is Nothing Then
                   _sTotalsName = Layer.Attributes.GetValidName(_sTotalsName, 0)
               End If
           End Set
       End Property

       ''' <summary>
       ''' Units from a bound totals attribute are trimmed on read; the setter trims the value and
       ''' pushes it to that attribute.
       ''' </summary>
       Public Property TotalsUnits() As String Implements ICVLUDModelItem.TotalsUnits
           Get
               If Not TotalsAttribute Is Nothing Then
                   _sTotalsUnits = TotalsAttribute.Units.Trim
               End If
               Return _sTotalsUnits
           End Get
           Set(ByVal value As String)
               _sTotalsUnits = value.Trim

               If Not TotalsAttribute Is Nothing Then
                   TotalsAttribute.Units = _sTotalsUnits
               End If
           End Set
       End Property

       ''' <summary>
       ''' Units are trimmed on both read and write, and the setter accepts an empty value and
       ''' pushes it to a bound attribute.
       ''' </summary>
       Public Property Units() As String Implements ICVLUDModelItem.Units
           Get
               If Not Attribute Is Nothing Then
                   _sUnits = Attribute.Units.Trim
               End If
               Return _sUnits
           End Get
           Set(ByVal value As String)
               _sUnits = value.Trim

               If Not Attribute Is Nothing Then
                   Attribute.Units = _sUnits
               End If
           End Set
       End Property

       ''' <summary>
       ''' A formula-based item always reads as empty. Otherwise, the raw value is run through
       ''' ValidateValue on the first read after a set, and the result is cached. Later reads return
       ''' the cache, even if ValueType or the bound attribute has changed since. For example, under
       ''' a culture with '.' as the decimal separator, setting " 3.50" on an unbound Number item
       ''' stores "3.50" and reads back "3.5".
       ''' </summary>
       Public Property Value() As String Implements ICVLUDModelItem.Value
           Get
               Dim sReturn As String = ""
               If Not IsFormulaBased Then
                   If Not Validated Then
                       _sValidatedValue = ValidateValue(_sValue)
                       sReturn = _sValidatedValue

                       Validated = True
                   Else
                       sReturn = _sValidatedValue
                   End If
               End If
               Return sReturn
           End Get
           Set(ByVal value As String)
               ' A value that is the same object as _sNONE becomes "0" before it is stored; Is
               ' compares references, not text.
               If value Is _sNONE Then

                   value = "0"
               End If
               ' Setting a value clears the cache, so the next read revalidates.
               _sValue = value.Trim
               Validated = False
           End Set
       End Property

       ''' <summary>
       ''' The getter yields one of four upper-case names, or an empty string for any other value
       ''' type. The setter compares trimmed, upper-cased input, so "number " sets Number, and
       ''' unknown text leaves ValueType unchanged.
       ''' </summary>
       Public Property ValueTypeString() As String Implements ICVLUDModelItem.ValueTypeString
           Get
               Dim sVal As String = ""
               Select Case ValueType
                   Case ecv_ValueType.Boolean
                       sVal = "BOOLEAN".ToUpper
                   Case ecv_ValueType.Number
                       sVal = "NUMBER".ToUpper
                   Case ecv_ValueType.String
                       sVal = "STRING".ToUpper
                   Case ecv_ValueType.Value
                       sVal = "VALUE".ToUpper
               End Select

               Return sVal
           End Get
           Set(ByVal value As String)
               Dim uCase As String = value.Trim.ToUpper

               Select Case uCase
                   Case "BOOLEAN"
                       _ValueType = ecv_ValueType.Boolean

                   Case "NUMBER"
                       _ValueType = ecv_ValueType.Number

                   Case "STRING"
                       _ValueType = ecv_ValueType.String

                   Case "VALUE"
                       _ValueType = ecv_ValueType.Value

               End Select

           End Set
       End Property

       Public Property Visible() As Boolean Implements ICVLUDModelItem.Visible
           Get
               Return _visible
           End Get
           Set(ByVal value As Boolean)
               _visible = value
           End Set
       End Property

#End Region

#Region "Private members"

       Private _Analysis As ICVAnalysis = Nothing
       ''' <summary>
       ''' Set by Initialize, ResetAttribute, a copy constructor or lazily by the Attribute getter,
       ''' and cleared whenever a type, formula, ID or name check fails.
       ''' </summary>
       Private _Attribute As ICVAttribute = Nothing
       ''' <summary>
       ''' When non-empty, this ID makes the Attribute getter bind by ID instead of by name.
       ''' </summary>
       Private _AttrID As System.Guid
       ''' <summary>
       ''' When False, the Attribute and TotalsAttribute getters never bind by name, and
       ''' ResetAttribute only unbinds.
       ''' </summary>
       Private _bCanRename As Boolean = True
       Private _bCanShift As Boolean = False
       Private _bFormulaBased As Boolean = False
       Private _bIncludeInModel As Boolean = False
       Private _bIsTemplateItem As Boolean = False
       ''' <summary>
       ''' Cache flag for Value: cleared by the Value setter and set after ValidateValue runs.
       ''' </summary>
       Private _bIsValidated As Boolean = False
       Private _bSummaryAvg As Boolean
       Private _bSummarySum As Boolean
       Private _CVValue As ICVValue = Nothing
       ''' <summary>
       ''' These defaults stand when neither a bound attribute nor an accepted argument supplies a
       ''' value.
       ''' </summary>
       Private _iDecimals As Integer = 2
       Private _iLength As Integer = 50
       Private _iTotalsDecimals As Integer = 2
       Private _Layer As ICVLayer = Nothing
       ''' <summary>
       ''' Lets the Layer getter find the layer in the analysis when no layer object is held.
       ''' </summary>
       Private _LayerID As System.Guid
       Private _sAttrName As String = ""
       Private _sCategory As String = ""
       Private _sDescription As String = ""
       Private _sNONE As String
       Private _sTotalsCategory As String = ""
       Private _sTotalsDescription As String = ""
       Private _sTotalsName As String = ""
       Private _sTotalsUnits As String = ""
       Private _sUnits As String = ""
       ''' <summary>
       ''' Cached output of ValidateValue for the current raw value.
       ''' </summary>
       Private _sValidatedValue As String = ""
       ''' <summary>
       ''' Raw, trimmed value as last set; it is validated only on read.
       ''' </summary>
       Private _sValue As String = ""
       Private _TotalsAttribute As ICVAttribute = Nothing
       Private _TotalsAttrID As System.Guid
       Private _ValueType As ecv_ValueType = ecv_ValueType.Number
       Private _visible As Boolean = True

#End Region

#Region "Private properties"

       Private Property Validated() As Boolean
           Get
               Return _bIsValidated
           End Get
           Set(ByVal value As Boolean)
               _bIsValidated = value
           End Set
       End Property

#End Region

#Region "Public properties - Not used To Serialize"

       ''' <summary>
       ''' Falls back to a bound attribute's analysis and caches it; it stays Nothing for an unbound
       ''' item that was never initialized.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property Analysis() As ICVAnalysis
           Get
               If _Analysis Is Nothing AndAlso Not Attribute Is Nothing Then
                   _Analysis = Attribute.Analysis
               End If
               Return _Analysis
           End Get
       End Property

       ''' <summary>
       ''' An unbound item holding a layer binds by stored ID first. Only when no ID is stored does
       ''' it bind by name, and then only when CanRename is True; it caches the found attribute's ID
       ''' so later rebinding goes by ID. No formula or data-type check is made here; those checks
       ''' belong to Initialize, ResetAttribute and AttributeExists. Each read also copies the
       ''' attribute's length and decimals into the local fields.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property Attribute() As ICVAttribute Implements ICVLUDModelItem.Attribute
           Get
               If (_Attribute Is Nothing) Then
                   ' Attribute bound By ID, or by Name? By ID
                   If (Not _Layer Is Nothing) AndAlso _
                       (_AttrID <> System.Guid.Empty) Then

                       _Attribute = _Layer.Attributes.Item(_AttrID)

                   ElseIf (Not _Layer Is Nothing AndAlso _
                           _Layer.Attributes.Contains(_sAttrName)) AndAlso _
                           _bCanRename Then
                       _Attribute = _Layer.Attributes.Item(_sAttrName)
                       _AttrID = _Attribute.ID
                   End If
               End If
               If Not _Attribute Is Nothing Then
                   _iLength = _Attribute.Length
                   _iDecimals = _Attribute.Decimals
               End If

               Return _Attribute
           End Get
       End Property

       ''' <summary>
       ''' True when the bound attribute's formula flag matches IsFormulaBased and the attribute is
       ''' numeric or flagged boolean. Otherwise, with a layer, it tries ResetAttribute, which also
       ''' accepts String attributes for String items. A False result always leaves the item
       ''' unbound, so reading this property can change the binding. For example, a String item
       ''' bound to a String attribute fails the first test and stays bound only if ResetAttribute
       ''' finds that attribute again by name.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property AttributeExists() As Boolean Implements ICVLUDModelItem.AttributeExists
           Get
               Dim bExists As Boolean = False
               If Not Attribute Is Nothing AndAlso _
                   IsFormulaBased = IsDynamic Then
                   If Attribute.IsBoolean OrElse _
                       Attribute.DataType = ecv_FieldType.Double OrElse _
                       Attribute.DataType = ecv_FieldType.Integer OrElse _
                       Attribute.DataType = ecv_FieldType.Single OrElse _
                       Attribute.DataType = ecv_FieldType.SmallInteger Then

                       bExists = True
                   End If
               End If
               If (Not bExists) AndAlso (Not Layer Is Nothing) Then
                   bExists = ResetAttribute()
               End If
               If (Not bExists) Then
                   _Attribute = Nothing
               End If
               Return bExists
           End Get
       End Property

       <System.Xml.Serialization.XmlIgnore()> _
       Public Property CanRename() As Boolean Implements ICVLUDModelItem.CanRename
           Get
               Return _bCanRename
           End Get
           Set(ByVal value As Boolean)
               _bCanRename = value
           End Set
       End Property

       ''' <summary>
       ''' Builds a new value object on every read from ValueType and the validated Value, so a
       ''' formula-based item yields an empty value string.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property CVValue() As ICVValue Implements ICVLUDModelItem.CVValue
           Get
               Return New RenmeLix.Analysis.CVValue(ValueType, Value)
           End Get
       End Property

       ''' <summary>
       ''' Reads the _Attribute field directly, so it does not trigger lazy binding. For an unbound
       ''' item, Boolean maps to SmallInteger, Number to Double and String to String, and any other
       ''' value type, such as Value, falls back to Double.
       ''' </summary>
       Public ReadOnly Property DataType() As ecv_FieldType Implements ICVLUDModelItem.DataType
           Get
               ' Find the default DataType for a given ValueType
               Dim aReturn As ecv_FieldType = ecv_FieldType.Double

               If Not _Attribute Is Nothing Then
                   aReturn = _Attribute.DataType
               Else
                   Select Case _ValueType
                       Case ecv_ValueType.Boolean
                           aReturn = ecv_FieldType.SmallInteger
                       Case ecv_ValueType.Number
                           aReturn = ecv_FieldType.Double
                       Case ecv_ValueType.String
                           aReturn = ecv_FieldType.String
                   End Select
               End If
               Return aReturn
           End Get
       End Property

       ''' <summary>
       ''' The icon is chosen in this order: a bound formula attribute gets the dynamic icon, a
       ''' bound non-formula attribute gets the attribute icon, an unbound formula-based item gets
       ''' the dynamic non-attribute icon, and anything else gets the plain non-attribute icon.
       ''' Reading IsDynamic and Attribute may bind an attribute lazily while this runs.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property DynamicImage() As System.Drawing.Image Implements ICVLUDModelItem.DynamicImage
           Get
               Dim goImage As System.Drawing.Image = Nothing
               If IsDynamic Then
                   ' Dynamic Image
                   goImage = LUDResourceLoader.LoadBitmap("DynamicAttributes-16.gif")

               ElseIf (Not IsDynamic) AndAlso (Not Attribute Is Nothing) Then
                   ' Static Template item
                   goImage = LUDResourceLoader.LoadBitmap("Attributes-16.gif")

               ElseIf (Not IsDynamic) AndAlso (IsFormulaBased) Then
                   ' Static Template item
                   goImage = LUDResourceLoader.LoadBitmap("DynamicNonAttributes-16.gif")

               Else
                   ' New Attribute icon
                   goImage = LUDResourceLoader.LoadBitmap("NonAttributes-16.gif")

               End If
               Return goImage
           End Get
       End Property

       ''' <summary>
       ''' True only when an attribute is bound and it has a formula; reading this may bind an
       ''' attribute lazily.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property IsDynamic() As Boolean Implements ICVLUDModelItem.IsDynamic
           Get
               Dim bReturn As Boolean = False

               If Not Attribute Is Nothing Then
                   If Attribute.HasFormula Then
                       bReturn = True
                   End If
               End If
               Return bReturn
           End Get
       End Property

       ''' <summary>
       ''' An item holding no layer takes the bound attribute's layer first. Failing that, with a
       ''' stored LayerID and a reachable analysis, it scans Analysis.Layers for a matching ID.
       ''' Whatever layer is found is cached.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property Layer() As ICVLayer Implements ICVLUDModelItem.Layer
           Get
               If (_Layer Is Nothing) AndAlso Not _Attribute Is Nothing Then
                   _Layer = _Attribute.Layer
               ElseIf (_Layer Is Nothing AndAlso _
                       Not _LayerID.Equals(System.Guid.Empty) AndAlso _
                       Not Analysis Is Nothing) Then
                   Dim aLayer As ICVLayer
                   For Each aLayer In Analysis.Layers
                       If aLayer.ID.Equals(_LayerID) Then
                           _Layer = aLayer
                           Exit For
                       End If
                   Next
               End If
               Return _Layer
           End Get
       End Property

       ''' <summary>
       ''' Always False for this item type.
       ''' </summary>
       Public ReadOnly Property Required() As Boolean Implements ICVLUDModelItem.Required
           Get
               Return False
           End Get
       End Property

       ''' <summary>
       ''' Binds lazily like Attribute: by stored totals ID first, scanning the layer's attributes,
       ''' or else by the stored totals name when CanRename is True, caching that attribute's ID. It
       ''' reads the _sTotalsName field rather than the TotalsName getter and applies no type check;
       ''' the Number-only rule lives in Initialize.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property TotalsAttribute() As ICVAttribute Implements ICVLUDModelItem.TotalsAttribute
           Get
               If (_TotalsAttribute Is Nothing) Then
                   ' Attribute bound By ID, or by Name? By ID
                   If (Not _Layer Is Nothing) AndAlso _
                       _TotalsAttrID <> System.Guid.Empty Then
                       Dim aAttr As ICVAttribute
                       For Each aAttr In _Layer.Attributes
                           If aAttr.ID.Equals(_TotalsAttrID) Then
                               _TotalsAttribute = aAttr
                               Exit For
                           End If
                       Next

                   ElseIf Not _Layer Is Nothing AndAlso _
                              _Layer.Attributes.Contains(_sTotalsName) AndAlso _
                              _bCanRename Then
                       _TotalsAttribute = _Layer.Attributes.Item(_sTotalsName)
                       _TotalsAttrID = _TotalsAttribute.ID
                   End If

               End If

               Return _TotalsAttribute
           End Get
       End Property

       ''' <summary>
       ''' Read-only here; it changes only through the constructors and the ValueTypeString setter.
       ''' </summary>
       <System.Xml.Serialization.XmlIgnore()> _
       Public ReadOnly Property ValueType() As ecv_ValueType Implements ICVLUDModelItem.ValueType
           Get
               Return _ValueType
           End Get
       End Property

#End Region

#Region "Public Methods"

       ''' <summary>
       ''' Rebinds by name from scratch. It needs a non-empty stored name, a layer and CanRename.
       ''' The named attribute must exist, fit the value type, and have a formula flag equal to
       ''' IsFormulaBased. Returns True only when an attribute ends up bound; every failure path
       ''' leaves the item unbound.
       ''' </summary>
       Public Function ResetAttribute() As Boolean Implements ICVLUDModelItem.ResetAttribute
           Dim bReturn As Boolean = False

           If (_sAttrName <> "" AndAlso _
               Not Layer Is Nothing AndAlso _
               CanRename) Then

               If Layer.Attributes.Contains(_sAttrName) Then
                   Dim aAttr As ICVAttribute = Nothing
                   aAttr = Layer.Attributes.Item(_sAttrName)

                   ' Fit means: Boolean items need a boolean-flagged attribute whatever its field
                   ' type, Number items need any of the four numeric field types, and String items
                   ' need a String field. For example, a Number item accepts a Single field, and
                   ' unlike in Initialize, also a boolean-flagged numeric field. A String item
                   ' with a Double field fails and is unbound.
                   If ((_ValueType = ecv_ValueType.Boolean AndAlso aAttr.IsBoolean) OrElse _
                           (_ValueType = ecv_ValueType.Number AndAlso _
                               (aAttr.DataType = ecv_FieldType.Double OrElse _
                                   aAttr.DataType = ecv_FieldType.Integer OrElse _
                                   aAttr.DataType = ecv_FieldType.Single OrElse _
                                   aAttr.DataType = ecv_FieldType.SmallInteger)) OrElse _
                       (_ValueType = ecv_ValueType.String AndAlso _
                           aAttr.DataType = ecv_FieldType.String)) Then

                       ' Is the Attribute found either a Formula- or non-Formula-based Attribute
                       If aAttr.HasFormula = IsFormulaBased Then
                           ' After binding, the same sync as in Initialize runs: length and
                           ' decimals come from the attribute, and for description, category and
                           ' units a non-empty local value is written to the attribute while an
                           ' empty one is filled from it.
                           _Attribute = aAttr
                           If Not _Attribute Is Nothing Then
                               _iLength = _Attribute.Length
                               _iDecimals = _Attribute.Decimals

                               ' If a new description is set, re-set the Attribute description
                               ' If not, get the Attribute's description & set on the ModelMetaItem
                               If _sDescription <> "" Then
                                   _Attribute.Description = _sDescription
                               Else
                                   _sDescription = _Attribute.Description
                               End If

                               ' If new Category is set, re-set the Attribute Category
                               ' If not, get the Attribute's Category & set on the ModelMetaItem
                               If _sCategory <> "" Then
                                   ' Analysis must be reachable here; with an attribute bound, it
                                   ' falls back to the attribute's own analysis.
                                   If Not Analysis.Categories.Contains(_sCategory) Then
                                       Analysis.Categories.NewCategory(_sCategory)
                                   End If
                                   _Attribute.Category = _sCategory
                               Else
                                   _sCategory = _Attribute.Category
                               End If

                               ' If new Units are set, re-set the Attribute Units
                               ' If not, get the Attribute's Units & set on the ModelMetaItem
                               If _sUnits <> "" Then
                                   _Attribute.Units = _sUnits
                               Else
                                   _sUnits = _Attribute.Units
                               End If
                           End If

                           bReturn = True

                       Else
                           ' Not the Formula/Non-Formula-based flag on the found Attribute
                           _Attribute = Nothing
                       End If

                   Else
                       ' ValueType doesn't match
                       _Attribute = Nothing
                   End If

               Else
                   ' Attribute not found
                   _Attribute = Nothing
               End If

           Else
               ' Input Attribute name is empty, layer is nothing, or Template
               _Attribute = Nothing
           End If

           Return bReturn
       End Function

       ''' <summary>
       ''' Acts only for a bound, shiftable item. The name is passed through the layer's
       ''' GetValidName, and when the result differs from the attribute's name the item is unbound,
       ''' so it no longer follows that attribute. It returns True in that case too, and False when
       ''' no check was made.
       ''' </summary>
       Public Function ResetName() As Boolean Implements ICVLUDModelItem.ResetName
           Dim bReturn As Boolean = False

           If Not Attribute Is Nothing Then
               If CanShift Then
                   _sAttrName = Layer.Attributes.GetValidName(Name, 0)

                   If _sAttrName <> Attribute.Name Then
                       ' Attribute name no longer matches previously used name
                       _Attribute = Nothing
                   End If

                   bReturn = True

               End If
           End If

           Return bReturn

       End Function

       ''' <summary>
       ''' Normalizes input text to the stored form. Boolean items give "yes" or "no":
       ''' Boolean.TryParse handles "true" and "false" in any case, and "yes" and "no" are then
       ''' matched case-insensitively. Anything else, for example "1", gives "no". Other items are
       ''' parsed by the bound attribute's field type, or by Number or String when unbound.
       ''' </summary>
       Public Function ValidateValue(ByVal sInValue As String) As String Implements ICVLUDModelItem.ValidateValue

           Dim sReturn As String = ""

           ' Any exception inside this block is swallowed, and the result is whatever sReturn held
           ' at that point, usually the empty string; a Nothing input to a Boolean item ends this
           ' way.
           Try
               ' Need to determine the ValueType and take 
               ' appropriate action
               If ValueType = ecv_ValueType.Boolean Then
                   Dim bValue As Boolean = False
                   If Boolean.TryParse(sInValue, bValue) Then
                       If bValue Then
                           sReturn = "yes"
                       Else
                           sReturn = "no"
                       End If
                   Else
                       If ((sInValue.ToUpper = "YES") OrElse _
                           (sInValue.ToUpper = "TRUE")) Then
                           sReturn = "yes"
                       ElseIf ((sInValue.ToUpper = "NO") OrElse _
                           (sInValue.ToUpper = "FALSE")) Then
                           sReturn = "no"
                       Else
                           ' Provide a default value of "No"
                           sReturn = "no"
                       End If
                   End If

               Else
                   ' Look to the underlying Attribute data type (could be a formula Attribute)
                   If Not Attribute Is Nothing Then
                       ' Numeric fields reformat a parsed value with ToString and fall back to
                       ' "0"; for example, "12.5" on an Integer field fails Integer.TryParse and
                       ' gives "0". String fields are cut to the attribute's length, so "abcdefg"
                       ' with length 5 becomes "abcde". Any other field type gives an empty
                       ' string.
                       Select Case Attribute.DataType
                           Case ecv_FieldType.Double
                               Dim fValue As Double = 0.0
                               If Double.TryParse(sInValue, fValue) Then
                                   sReturn = fValue.ToString
                               Else
                                   sReturn = "0"
                               End If
                           Case ecv_FieldType.Integer
                               Dim fValue As Integer = 0
                               If Integer.TryParse(sInValue, fValue) Then
                                   sReturn = fValue.ToString
                               Else
                                   sReturn = "0"
                               End If
                           Case ecv_FieldType.SmallInteger
                               Dim fValue As Short = 0
                               If Short.TryParse(sInValue, fValue) Then
                                   sReturn = fValue.ToString
                               Else
                                   sReturn = "0"
                               End If
                           Case ecv_FieldType.Single
                               Dim fValue As Single = 0.0F
                               If Single.TryParse(sInValue, fValue) Then
                                   sReturn = fValue.ToString
                               Else
                                   sReturn = "0"
                               End If
                           Case ecv_FieldType.String
                               If sInValue.Length > Attribute.Length Then
                                   sReturn = sInValue.Substring(0, Attribute.Length)
                               Else
                                   sReturn = sInValue
                               End If
                           Case Else
                               sReturn = ""
                       End Select

                   Else
                       ' No Attribute bound to the MetaItem
                       ' All data types should be valid. "No data type" is a string
                       Select Case ValueType
                           ' Unbound Number items are parsed as Double, with "0" on failure.
                           ' String items keep the text as given, and any other value type, such
                           ' as Value, gives an empty string.
                           Case ecv_ValueType.Number
                               Dim dValue As Double = 0.0
                               If Double.TryParse(sInValue, dValue) Then
                                   sReturn = dValue.ToString
                               Else
                                   sReturn = "0"
                               End If
                           Case ecv_ValueType.String
                               sReturn = sInValue
                           Case Else
                               sReturn = ""
                       End Select
                   End If
               End If

           Catch
           End Try

           Return sReturn

       End Function

#End Region

   End Class
