Imports System
Imports RenmeLix.Analysis
Imports System.Xml.Serialization
Imports RenmeLix.BasicUI

''' <summary>
''' Represents a reference to RenmeLix attribute. A <c>ModelAttrItem</c> can be used to track the include, inactive, 
''' and required state as well as the value of a RenmeLix attribute. This object can also store the name, units, category, length, decimals, and description for a RenmeLix attribute.
''' </summary>
''' <remarks>
''' The value type and name of the attribute it represents cannot be changed. 
''' So while the attribute name, units, category, length, decimals, and description for the RenmeLix attribute it represents can be modified, 
''' the level information stored in the RenmeLix attribute it represents can not be changed by any object of this class.
''' </remarks>
Public Class ModelAttrItem
    Implements ICVLUDModelItem

    'constructors

    Public Sub New()
    End Sub

    Public Sub New(ByVal anLUDItem As ICVLUDModelItem)
        Me.New(anLUDItem, Nothing)
    End Sub

    ''' <summary>
    ''' Copies a model item, optionally onto another layer. Attribute metadata is taken from the
    ''' source's attribute only when aLayer is the same layer object the source uses; otherwise
    ''' the source's stored texts and numbers are used.
    ''' </summary>
    Public Sub New(ByVal anLUDItem As ICVLUDModelItem, ByVal aLayer As ICVLayer)
        Me.New()
        _attributeName = anLUDItem.Name
        If Not aLayer Is Nothing Then
            _layer = aLayer
            _analysis = _layer.Analysis
            ' Is compares references, so an equivalent but distinct layer object does not
            ' count as the same layer.
            If anLUDItem.Layer Is aLayer AndAlso Not anLUDItem.Attribute Is Nothing Then
                _attribute = anLUDItem.Attribute
                _units = _attribute.Units
                _category = _attribute.Category
                _description = _attribute.Description
                _length = _attribute.Length
                _decimals = _attribute.Decimals
            End If
        Else
            ' Without aLayer, the source's own layer is reused.
            _layer = anLUDItem.Layer
            If Not _layer Is Nothing Then
                _analysis = _layer.Analysis
            End If
        End If
        ' The item is marked as a template exactly when a layer ended up being known.
        If _layer Is Nothing Then
            _isTemplateItem = False
        Else
            _isTemplateItem = True
        End If
        _isRequired = anLUDItem.Required
        _includeInModel = anLUDItem.IncludeInModel
        _value = anLUDItem.Value
        _valueType = anLUDItem.ValueType
        _canShift = anLUDItem.CanShift
        ' Only non-empty texts and in-range numbers overwrite the defaults. Length must be 1
        ' to 255 and decimals 0 or more. Example: a length of 300 keeps 50.
        If _attribute Is Nothing Then
            If anLUDItem.Units <> "" Then
                _units = anLUDItem.Units
            End If
            If anLUDItem.Category <> "" Then
                _category = anLUDItem.Category
            End If
            If anLUDItem.Description <> "" Then
                _description = anLUDItem.Description
            End If
            If anLUDItem.Length > 0 AndAlso anLUDItem.Length < 256 Then
                _length = anLUDItem.Length
            End If
            If anLUDItem.Decimals >= 0 Then
                _decimals = anLUDItem.Decimals
            End If
        End If
        If anLUDItem.TotalsName <> "" Then
            _totalsName = anLUDItem.TotalsName
        End If
        If Not anLUDItem.TotalsAttribute Is Nothing Then
            ' The totals attribute is copied only when it sits on this item's layer object.
            ' Layer may already resolve from the attribute bound above.
            If anLUDItem.TotalsAttribute.Layer Is Layer AndAlso Not Layer Is Nothing Then
                _totalsAttribute = anLUDItem.TotalsAttribute
                _totalsUnits = _totalsAttribute.Units
                _totalsDecimals = _totalsAttribute.Decimals
                _totalsCategory = _totalsAttribute.Category
                _totalsDescription = _totalsAttribute.Description
            End If
        ElseIf _totalsName <> "" Then
            ' Private totals metadata is copied only when no totals attribute is given and a
            ' totals name is known.
            If anLUDItem.TotalsUnits <> "" Then
                _totalsUnits = anLUDItem.TotalsUnits
            End If
            If anLUDItem.TotalsDecimals >= 0 Then
                _totalsDecimals = anLUDItem.TotalsDecimals
            End If
            If anLUDItem.TotalsCategory <> "" Then
                _totalsCategory = anLUDItem.TotalsCategory
            End If
            If anLUDItem.TotalsDescription <> "" Then
                _totalsDescription = anLUDItem.TotalsDescription
            End If
        End If
        ' Binds by name on the layer and, if a compatible attribute is found, syncs metadata.
        ' Otherwise any attribute taken above is dropped.
        ResetAttribute()
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal bCanShift As Boolean, ByVal bRequired As Boolean, ByVal aTotalsAttribute As ICVAttribute, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer, ByVal sTotalsCategory As String)
        Me.New(anAttribute, bIncludeInModel, sValue, bCanShift, bRequired, aTotalsAttribute, sTotalsName, sTotalsUnits, iTotalsDecimals, sTotalsCategory, "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal bCanShift As Boolean, ByVal bRequired As Boolean, ByVal aTotalsAttribute As ICVAttribute, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer)
        Me.New(anAttribute, bIncludeInModel, sValue, bCanShift, bRequired, aTotalsAttribute, sTotalsName, sTotalsUnits, iTotalsDecimals, "", "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal bCanShift As Boolean, ByVal bRequired As Boolean, ByVal aTotalsAttribute As ICVAttribute, ByVal sTotalsName As String, ByVal sTotalsUnits As String)
        Me.New(anAttribute, bIncludeInModel, sValue, bCanShift, bRequired, aTotalsAttribute, sTotalsName, sTotalsUnits, 2, "", "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal bCanShift As Boolean, ByVal bRequired As Boolean, ByVal aTotalsAttribute As ICVAttribute, ByVal sTotalsName As String)
        Me.New(anAttribute, bIncludeInModel, sValue, bCanShift, bRequired, aTotalsAttribute, sTotalsName, "", 2, "", "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal bCanShift As Boolean, ByVal bRequired As Boolean, ByVal aTotalsAttribute As ICVAttribute)
        Me.New(anAttribute, bIncludeInModel, sValue, bCanShift, bRequired, aTotalsAttribute, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal bCanShift As Boolean, ByVal bRequired As Boolean)
        Me.New(anAttribute, bIncludeInModel, sValue, bCanShift, bRequired, Nothing, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal bCanShift As Boolean)
        Me.New(anAttribute, bIncludeInModel, sValue, bCanShift, False, Nothing, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String)
        Me.New(anAttribute, bIncludeInModel, sValue, True, False, Nothing, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean)
        Me.New(anAttribute, bIncludeInModel, "", True, False, Nothing, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal anAttribute As ICVAttribute)
        ' Shorter overloads fill in CanShift True, Required False, totals decimals 2 and empty
        ' texts.
        Me.New(anAttribute, False, "", True, False, Nothing, "", "", 2, "", "")
    End Sub

    ''' <summary>
    ''' anAttribute and sValue must not be Nothing; both are dereferenced below.
    ''' </summary>
    Public Sub New(ByVal anAttribute As ICVAttribute, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal bCanShift As Boolean, ByVal bRequired As Boolean, ByVal aTotalsAttribute As ICVAttribute, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer, ByVal sTotalsCategory As String, ByVal sTotalsDescription As String)
        Me.New()
        _isRequired = bRequired
        _attribute = anAttribute
        _includeInModel = bIncludeInModel
        _value = sValue.Trim
        ' ValueType reads the attribute just assigned, so the stored type comes from its field
        ' type.
        _valueType = ValueType
        _layer = _attribute.Layer
        _attributeName = _attribute.Name
        ' A given totals attribute's metadata wins over the separate totals arguments.
        If Not aTotalsAttribute Is Nothing Then
            _totalsAttribute = aTotalsAttribute
            _totalsName = _totalsAttribute.Name
            _totalsUnits = _totalsAttribute.Units
            _totalsDecimals = _totalsAttribute.Decimals
            _totalsCategory = _totalsAttribute.Category
            _totalsDescription = _totalsAttribute.Description
        ElseIf sTotalsName <> "" Then
            _totalsName = sTotalsName
            If sTotalsUnits <> "" Then
                _totalsUnits = sTotalsUnits
            End If
            ' Negative decimals leave the default of 2.
            If iTotalsDecimals >= 0 Then
                _totalsDecimals = iTotalsDecimals
            End If
            If sTotalsCategory <> "" Then
                _totalsCategory = sTotalsCategory
            End If
            If sTotalsDescription <> "" Then
                _totalsDescription = sTotalsDescription
            End If
        End If
        ' Looks the attribute up again by name on its layer. An attribute whose field type
        ' maps to ecv_Value ends up unbound.
        ResetAttribute()
        _canShift = bCanShift
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal bRequired As Boolean, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer, ByVal sTotalsCategory As String)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, iLength, iDecimals, sDescription, bRequired, sTotalsName, sTotalsUnits, iTotalsDecimals, sTotalsCategory, "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal bRequired As Boolean, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, iLength, iDecimals, sDescription, bRequired, sTotalsName, sTotalsUnits, iTotalsDecimals, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal bRequired As Boolean, ByVal sTotalsName As String, ByVal sTotalsUnits As String)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, iLength, iDecimals, sDescription, bRequired, sTotalsName, sTotalsUnits, 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal bRequired As Boolean, ByVal sTotalsName As String)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, iLength, iDecimals, sDescription, bRequired, sTotalsName, "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal bRequired As Boolean)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, iLength, iDecimals, sDescription, bRequired, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, iLength, iDecimals, sDescription, False, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, iLength, iDecimals, "", False, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, iLength, 2, "", False, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean)
        ' The defaults here are length 50 and decimals 2.
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanshift, 50, 2, "", False, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, sCategory, True, 50, 2, "", False, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, sUnits, "", True, 50, 2, "", False, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, sValue, "", "", True, 50, 2, "", False, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean)
        Me.New(sAttributeName, aLayer, aValueType, bIncludeInModel, "", "", "", True, 50, 2, "", False, "", "", 2, "", "")
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType)
        Me.New(sAttributeName, aLayer, aValueType, False, "", "", "", True, 50, 2, "", False, "", "", 2, "", "")
    End Sub

    ''' <summary>
    ''' sValue must not be Nothing. The item's own texts are trimmed, but the totals texts are
    ''' not.
    ''' </summary>
    Public Sub New(ByVal sAttributeName As String, ByVal aLayer As ICVLayer, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanshift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal bRequired As Boolean, ByVal sTotalsName As String, ByVal sTotalsUnits As String, ByVal iTotalsDecimals As Integer, ByVal sTotalsCategory As String, ByVal sTotalsDescription As String)
        Me.New()
        _isRequired = bRequired
        _layer = aLayer
        _attributeName = sAttributeName
        _valueType = aValueType
        _includeInModel = bIncludeInModel
        _value = sValue.Trim
        _canShift = bCanshift
        If sUnits <> "" Then
            _units = sUnits.Trim
        End If
        If sCategory <> "" Then
            _category = sCategory.Trim
        End If
        If sDescription <> "" Then
            _description = sDescription.Trim
        End If
        If iLength > 0 AndAlso iLength < 256 Then
            _length = iLength
        End If
        If iDecimals >= 0 Then
            _decimals = iDecimals
        End If
        ' Each totals setting is copied on its own here, without requiring a totals name.
        If sTotalsName <> "" Then
            _totalsName = sTotalsName
        End If
        If sTotalsUnits <> "" Then
            _totalsUnits = sTotalsUnits
        End If
        If iTotalsDecimals >= 0 Then
            _totalsDecimals = iTotalsDecimals
        End If
        If sTotalsCategory <> "" Then
            _totalsCategory = sTotalsCategory
        End If
        If sTotalsDescription <> "" Then
            _totalsDescription = sTotalsDescription
        End If
        ' Binds to an existing attribute of that name only if its type is compatible.
        ResetAttribute()
    End Sub

    Public Sub New(ByVal aParam As AttributeParams, ByVal aLayer As ICVLayer)
        Me.New(aParam, aLayer, True)
    End Sub

    Public Sub New(ByVal aParam As AttributeParams, ByVal aLayer As ICVLayer, ByVal bInclude As Boolean)
        Me.New()
        _isRequired = aParam.Required
        _layer = aLayer
        _attributeName = aParam.Name
        _valueType = aParam.ValueType
        _includeInModel = bInclude
        _canShift = aParam.CanShift
        If aParam.Units <> "" Then
            _units = aParam.Units
        End If
        If aParam.Category <> "" Then
            _category = aParam.Category
            ' With a layer, the item's category and description also serve as the totals
            ' category and description. The layer-less overload does not do this.
            _totalsCategory = aParam.Category
        End If
        If aParam.Description <> "" Then
            _description = aParam.Description
            _totalsDescription = aParam.Description
        End If
        If aParam.Length > 0 AndAlso aParam.Length < 256 Then
            _length = aParam.Length
        End If
        If aParam.Decimals >= 0 Then
            _decimals = aParam.Decimals
        End If
        If aParam.TotalsName <> "" Then
            _totalsName = aParam.TotalsName
        End If
        If aParam.TotalsUnits <> "" Then
            _totalsUnits = aParam.TotalsUnits
        End If
        If aParam.TotalsDecimals >= 0 Then
            _totalsDecimals = aParam.TotalsDecimals
        End If
        ' Binds to an existing attribute of that name if its type is compatible.
        ResetAttribute()
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String)
        Me.New(sAttributeName, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, sDescription, False)
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer)
        Me.New(sAttributeName, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, iDecimals, "", False)
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer)
        Me.New(sAttributeName, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, iLength, 2, "", False)
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean)
        Me.New(sAttributeName, aValueType, bIncludeInModel, sValue, sUnits, sCategory, bCanShift, 50, 2, "", False)
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String)
        Me.New(sAttributeName, aValueType, bIncludeInModel, sValue, sUnits, sCategory, True, 50, 2, "", False)
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String)
        Me.New(sAttributeName, aValueType, bIncludeInModel, sValue, sUnits, "", True, 50, 2, "", False)
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String)
        Me.New(sAttributeName, aValueType, bIncludeInModel, sValue, "", "", True, 50, 2, "", False)
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean)
        Me.New(sAttributeName, aValueType, bIncludeInModel, "", "", "", True, 50, 2, "", False)
    End Sub

    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType)
        Me.New(sAttributeName, aValueType, False, "", "", "", True, 50, 2, "", False)
    End Sub

    ''' <summary>
    ''' Layer-less template item. No binding is attempted, and Layer and Attribute stay Nothing
    ''' until a layer ID is supplied. No totals settings are taken.
    ''' </summary>
    Public Sub New(ByVal sAttributeName As String, ByVal aValueType As ecv_ValueType, ByVal bIncludeInModel As Boolean, ByVal sValue As String, ByVal sUnits As String, ByVal sCategory As String, ByVal bCanShift As Boolean, ByVal iLength As Integer, ByVal iDecimals As Integer, ByVal sDescription As String, ByVal bRequired As Boolean)
        Me.New()
        _isRequired = bRequired
        _attributeName = sAttributeName
        _valueType = aValueType
        _includeInModel = bIncludeInModel
        _value = sValue.Trim
        ' Marked as a template even though no layer is known.
        _isTemplateItem = True
        _canShift = bCanShift
        If sUnits <> "" Then
            _units = sUnits.Trim
        End If
        If sCategory <> "" Then
            _category = sCategory.Trim
        End If
        If sDescription <> "" Then
            _description = sDescription.Trim
        End If
        If iLength > 0 AndAlso iLength < 256 Then
            _length = iLength
        End If
        If iDecimals >= 0 Then
            _decimals = iDecimals
        End If
    End Sub

    Public Sub New(ByVal aParam As AttributeParams)
        Me.New(aParam, True)
    End Sub

    Public Sub New(ByVal aParam As AttributeParams, ByVal bInclude As Boolean)
        Me.New()
        _isRequired = aParam.Required
        _attributeName = aParam.Name
        _valueType = aParam.ValueType
        _includeInModel = bInclude
        ' Marked as a template even though no layer is known. Totals settings from aParam are
        ' not copied here.
        _isTemplateItem = True
        _canShift = aParam.CanShift
        If aParam.Units <> "" Then
            _units = aParam.Units
        End If
        If aParam.Category <> "" Then
            _category = aParam.Category
        End If
        If aParam.Description <> "" Then
            _description = aParam.Description
        End If
        If aParam.Length > 0 AndAlso aParam.Length < 256 Then
            _length = aParam.Length
        End If
        If aParam.Decimals >= 0 Then
            _decimals = aParam.Decimals
        End If
    End Sub

    'public properties

    ''' <summary>
    ''' Gets the Name of the <c>ICVAnalysisComponent</c> object, as represented in Plan Metadata. 
    ''' </summary>
    ''' <remarks>
    ''' If this <c>ModelAttrItem</c> object refers to a dynamic attribute, this name will have no corresponding attribute in the RenmeLix analysis.
    ''' </remarks>
    ''' <seealso cref="cvanalysiscomponent.name"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    Public Property Name() As String Implements ICVLUDModelItem.Name
        Get
            ' Reading the name has side effects. An unbound name is replaced by a valid name
            ' for the layer and stored; a bound name is overwritten with the attribute's
            ' current name.
            Dim s As String = Nothing
            If Attribute Is Nothing Then
                If Not Layer Is Nothing Then
                    _attributeName = Layer.Attributes.GetValidName(_attributeName, 0)
                End If
                s = _attributeName
            Else
                s = Attribute.Name
                _attributeName = s
            End If
            Name = s
        End Get
        Set(ByVal Value As String)
            ' Setting the name does not drop a bound attribute. While one is bound, the getter
            ' still returns the attribute's name rather than the one set here. Value must not
            ' be Nothing.
            _attributeName = Value.Trim
            If Not Layer Is Nothing Then
                _attributeName = Layer.Attributes.GetValidName(_attributeName, 0)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the 128-bit class Guid of the <c>ICVAnalysisComponent</c> object referred to in Plan Metadata.
    ''' </summary>
    ''' <remarks>
    ''' The name of this item could change and this property would remain unchanged. If this <c>ModelAttrItem</c> object refers to a dynamic attribute, this guid will have no corresponding attribute in the RenmeLix analysis.
    ''' </remarks>
    ''' <seealso cref="cvanalysiscomponent.id"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    Public Property AttributeID() As String Implements ICVLUDModelItem.AttributeID
        Get
            ' An ID is returned only when an attribute is bound or a non-empty ID was stored;
            ' otherwise the result is an empty string.
            Dim sID As String = ""
            If Not Attribute Is Nothing Then
                _attrID = Attribute.ID
                sID = _attrID.ToString
            ElseIf (Attribute Is Nothing AndAlso
                    _attrID.Equals(System.Guid.Empty) = False) Then
                sID = _attrID.ToString
            End If
            AttributeID = sID
        End Get
        Set(ByVal Value As String)
            ' Unparseable text leaves g as Guid.Empty, which means "no ID". No exception
            ' reaches the caller.
            Dim sGuid As String = Value.Trim
            Dim g As System.Guid = New System.Guid()
            Try
                g = New System.Guid(sGuid)
            Catch

            End Try
            _attrID = g
            ' A non-empty ID that differs from the bound attribute's ID drops the binding, so
            ' the Attribute getter resolves it again by this ID. This happens only when a
            ' layer is known.
            If (Not Layer Is Nothing AndAlso
                _attrID.Equals(System.Guid.Empty) = False AndAlso
                Not _attribute Is Nothing) Then
                If (_attribute.ID.Equals(_attrID) = False) Then
                    _attribute = Nothing
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the item can be shifted between include in the model and inactive options
    ''' </summary>
    Public Property CanShift() As Boolean Implements ICVLUDModelItem.CanShift
        Get
            Return _canShift
        End Get
        Set(ByVal value As Boolean)
            _canShift = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the category of the <c>ModelAttrItem</c>. If the analysis has no attribute matching this <c>ModelAttrItem</c>'s attribute name and layer ID, this property will return a private empty string.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <seealso cref="cvcategoryitem.category"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    Public Property Category() As String Implements ICVLUDModelItem.Category
        Get
            ' Reading the category registers the attribute's category in the analysis if it is
            ' missing.
            If Not Attribute Is Nothing Then
                _category = Attribute.Category
                If Not Me.Analysis Is Nothing AndAlso
                   Me.Analysis.Categories.Contains(_category) = False Then
                    Me.Analysis.Categories.NewCategory(_category)
                End If
            End If
            Category = _category
        End Get
        Set(ByVal Value As String)
            ' Blank or whitespace-only input is ignored, so the category cannot be cleared
            ' through this setter. The attribute is updated only when an analysis is
            ' available.
            If Value.Trim <> "" Then
                _category = Value.Trim
                If Not Me.Analysis Is Nothing Then
                    If Me.Analysis.Categories.Contains(_category) = False Then
                        Me.Analysis.Categories.NewCategory(_category)
                    End If
                    If Not Attribute Is Nothing Then
                        Attribute.Category = _category
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the number of decimals of the <c>ModelAttrItem</c>. If the analysis has no attribute matching this <c>ModelAttrItem</c>'s attribute name and layer ID, this property will return a private value of 2.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <seealso cref="cvattribute.decimals"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    Public Property Decimals() As Integer Implements ICVLUDModelItem.Decimals
        Get
            If Not Attribute Is Nothing Then
                _decimals = Attribute.Decimals
            End If
            Decimals = _decimals
        End Get
        Set(ByVal Value As Integer)
            ' While an attribute is bound, its decimals win and this setter does nothing.
            ' Negative values are also ignored.
            If Attribute Is Nothing AndAlso Value >= 0 Then
                _decimals = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description of the <c>ModelAttrItem</c>. If the analysis has no attribute matching this <c>ModelAttrItem</c>'s attribute name and layer ID, this property will set a private description.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <seealso cref="cvanalysiscomponent.description"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    Public Property Description() As String Implements ICVLUDModelItem.Description
        Get
            If Not Attribute Is Nothing Then
                _description = Attribute.Description
            End If
            Description = _description
        End Get
        Set(ByVal Value As String)
            ' Unlike Units, the description is stored untrimmed and may be empty.
            _description = Value
            If Not Attribute Is Nothing Then
                Attribute.Description = _description
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether this <c>ModelAttrItem</c> should be included in the model.
    ''' </summary>
    ''' <seealso cref="cvattritem.include"/>
    Public Property IncludeInModel() As Boolean Implements ICVLUDModelItem.IncludeInModel
        Get
            ' A required item is always included, whatever was stored or set.
            If (Required) Then
                _includeInModel = True
            End If
            IncludeInModel = _includeInModel
        End Get
        Set(ByVal Value As Boolean)
            If (Required = False) Then
                _includeInModel = Value
            Else
                _includeInModel = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the <c>ModelAttrItem</c> is formula-based. The value is always false for <c>ModelAttrItems</c>.
    ''' </summary>
    ''' <remarks>This property is defined only for compatibility with the <c>ICVLUDModelItem</c> interface.</remarks>
    Public Property IsFormulaBased() As Boolean Implements ICVLUDModelItem.IsFormulaBased
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Property IsTemplateItem() As Boolean Implements ICVLUDModelItem.IsTemplateItem
        Get
            Return _isTemplateItem
        End Get
        Set(ByVal value As Boolean)
            _isTemplateItem = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the 128-bit class Guid of the <c>CVLayer</c> corresponding to this
    ''' <c>ModelAttrItem</c> object. The guid is stored in the Land Use Designer file.
    ''' </summary>
    ''' <seealso cref="cvanalysiscomponent.id"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    Public Property LayerID() As String Implements ICVLUDModelItem.LayerID
        Get
            Dim sID As String = ""
            If Not Layer Is Nothing Then
                sID = Layer.ID.ToString
                _layerID = Layer.ID
            ElseIf (Layer Is Nothing AndAlso
                    _layerID.Equals(System.Guid.Empty) = False) Then
                sID = _layerID.ToString
            End If
            LayerID = sID
        End Get
        Set(ByVal Value As String)
            ' Same rules as AttributeID. Bad text becomes Guid.Empty, and a non-empty ID that
            ' differs from the current layer's ID drops the layer.
            Dim sGuid As String = Value.Trim
            Dim g As New System.Guid
            Try
                g = New System.Guid(sGuid)
            Catch

            End Try
            _layerID = g
            If Not _layer Is Nothing Then
                If Not _layerID.Equals(System.Guid.Empty) Then
                    If (_layer.ID.Equals(_layerID) = False) Then
                        _layer = Nothing
                        _attribute = Nothing
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the length of the <c>ModelAttrItem</c>. If the analysis has no attribute matching this <c>ModelAttrItem</c>'s attribute name and layer ID, this property will return a private value of 50. The value cannot be exceed 256.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <seealso cref="cvattribute.length"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    Public Property Length() As Integer Implements ICVLUDModelItem.Length
        Get
            If Not Attribute Is Nothing Then
                _length = Attribute.Length
            End If
            Length = _length
        End Get
        Set(ByVal Value As Integer)
            ' The accepted range is 1 to 255, and only while no attribute is bound. Example: 0
            ' or 256 leaves the old value.
            If Attribute Is Nothing AndAlso Value > 0 AndAlso Value < 256 Then
                _length = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the units of the <c>ModelAttrItem</c>.  If the analysis has no attribute matching this <c>ModelAttrItem</c>'s attribute name and layer ID, this property will return a private empty string.
    ''' </summary>
    ''' <remarks></remarks>
    ''' <seealso cref="cvelement.units"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    Public Property Units() As String Implements ICVLUDModelItem.Units
        Get
            If Not Attribute Is Nothing Then
                ' The attribute's units are trimmed before they are cached.
                _units = Attribute.Units.Trim
            End If
            Units = _units
        End Get
        Set(ByVal Value As String)
            _units = Value.Trim
            If Not Attribute Is Nothing Then
                Attribute.Units = _units
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value of the <c>ModelAttrItem</c>.  
    ''' </summary>
    ''' <remarks>
    ''' Whitespace will be trimmed from a string passed in and "(none)" will be converted to a "0".
    ''' </remarks>
    Public Property Value() As String Implements ICVLUDModelItem.Value
        Get
            Dim sVal As String = ""
            ' IsFormulaBased is always False in this class, so this branch always runs.
            If Not IsFormulaBased Then     'formula items have no value
                ' The validated text is cached until the Value setter clears Validated.
                ' Binding another attribute or changing the value type does not by itself redo
                ' the validation.
                If Validated = False Then
                    _validatedValue = ValidateValue(_value)
                    sVal = _validatedValue
                    Validated = True
                Else
                    sVal = _validatedValue
                End If
            End If
            Value = sVal
        End Get
        Set(ByVal Value As String)
            ' Only the exact, case-sensitive text "(none)" is converted, and the check happens
            ' before trimming. So " (none) " is stored as "(none)" and is then validated like
            ' any other text.
            If (Value = _sNone) Then
                Value = "0"
            End If
            ' Value must not be Nothing, because Trim is called on it.
            _value = Value.Trim
            Validated = False
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the value type of the <c>ModelAttrItem</c> as a string. Possible strings returned include "BOOLEAN", "NUMBER", "STRING", and "VALUE".
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ValueTypeString() As String Implements ICVLUDModelItem.ValueTypeString
        Get
            Dim str As String = ""
            Select Case ValueType
                Case ecv_ValueType.Boolean
                    str = "BOOLEAN".ToUpper
                Case ecv_ValueType.Number
                    str = "NUMBER".ToUpper
                Case ecv_ValueType.String
                    str = "STRING".ToUpper
                Case ecv_ValueType.Value
                    str = "VALUE".ToUpper
            End Select
            ValueTypeString = str
        End Get
        Set(ByVal Value As String)
            ' Unrecognised text leaves the value type unchanged. While an attribute is bound,
            ' ValueType reports the attribute's type whatever is set here.
            Dim str As String = Value.Trim.ToUpper
            Select Case str
                Case "BOOLEAN"
                    _valueType = ecv_ValueType.Boolean
                Case "NUMBER"
                    _valueType = ecv_ValueType.Number
                Case "STRING"
                    _valueType = ecv_ValueType.String
                Case "VALUE"
                    _valueType = ecv_ValueType.Value
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether the item should be displayed
    ''' </summary>
    Public Property Visible() As Boolean Implements ICVLUDModelItem.Visible
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
        End Set
    End Property

    'private properties (internal use only)
    Private Property Validated As Boolean
        Get
            Return _isValidated
        End Get
        Set(value As Boolean)
            _isValidated = value
        End Set
    End Property


    'public methods

    Public Sub Initialize(ByVal FormsMgr As ICVFormsManager)
        ' FormsMgr must not be Nothing. Its analysis replaces any analysis taken from the
        ' layer.
        _formsManager = FormsMgr
        _analysis = _formsManager.Analysis

        ' Same sync rules as ResetAttribute: the item's non-empty texts are pushed to the
        ' attribute, and empty ones are pulled from it.
        If Not _attribute Is Nothing Then
            _length = _attribute.Length
            _decimals = _attribute.Decimals
            If _description <> "" Then
                _attribute.Description = _description
            Else
                _description = _attribute.Description
            End If
            If _category <> "" Then
                If Not Me.Analysis.Categories.Contains(_category) Then Me.Analysis.Categories.NewCategory(_category)
                _attribute.Category = _category
            Else
                _category = _attribute.Category
            End If
            If _units <> "" Then
                _attribute.Units = _units
            Else
                _units = _attribute.Units
            End If
        End If
        ' The totals attribute gets the same treatment, except that it has no length and its
        ' decimals always come from the attribute.
        If Not _totalsAttribute Is Nothing Then
            _totalsDecimals = _totalsAttribute.Decimals
            If _totalsDescription <> "" Then
                _totalsAttribute.Description = _totalsDescription
            Else
                _totalsDescription = _totalsAttribute.Description
            End If
            If _totalsCategory <> "" Then
                If Not Me.Analysis.Categories.Contains(_totalsCategory) Then Me.Analysis.Categories.NewCategory(_totalsCategory)
                _totalsAttribute.Category = _totalsCategory
            Else
                _totalsCategory = _totalsAttribute.Category
            End If
            If _totalsUnits <> "" Then
                _totalsAttribute.Units = _totalsUnits
            Else
                _totalsUnits = _totalsAttribute.Units
            End If
        End If
    End Sub

    ''' <summary>
    ''' If the model item is based on an attribute in the analysis, resets the name to comply with the current level set.
    ''' </summary>
    ''' <remarks>
    ''' If ResetName() command succeeds and the <b>name</b> of the model item is different from the <b>name</b> of an item in the analysis layer or has been changed to comply with a new level set, the returned <b>attribute</b> of the item will then become <b>null</b> the next time the attribute is requested.
    ''' </remarks>
    Public Function ResetName() As Boolean Implements ICVLUDModelItem.ResetName
        Dim bChanged As Boolean = False
        ' Runs only for a bound item whose CanShift is True. It returns True whenever it runs,
        ' even if the name did not change.
        If Not Attribute Is Nothing AndAlso CanShift Then
            ' Name returns the bound attribute's name here, so this checks whether that name
            ' is still valid for the layer. If GetValidName adjusts it, the binding is
            ' dropped.
            _attributeName = Layer.Attributes.GetValidName(Name, 0)
            If _attributeName <> Attribute.Name Then
                _attribute = Nothing
            End If
            bChanged = True
        End If
        ResetName = bChanged
    End Function

    ''' <summary>
    ''' If a valid analysis layer has been set but the item's underlying attribute is null, this command will search the analysis layer for an attribute matching the model item's name and layer ID and value type.  
    ''' </summary>
    ''' <remarks>
    ''' Once the underlying attribute is set, the length and decimal values can be set. If ResetAttribute() succeeds and the underlying attribute was changed, the returned <b>name, length</b>, and <b>decimal</b> values of the item will become identical to those of the underlying attribute on the next method call.
    ''' </remarks>
    Public Function ResetAttribute() As Boolean Implements ICVLUDModelItem.ResetAttribute
        Dim bChanged As Boolean = False
        ' A blank name, no layer, or CanRename set to False all clear the binding. Calling
        ' this can therefore unbind an item that was bound by ID or through a constructor.
        If (_attributeName <> "" AndAlso
            Not Layer Is Nothing AndAlso
            CanRename) Then
            If Layer.Attributes.Contains(_attributeName) Then
                Dim attrTemp As ICVAttribute = Nothing
                attrTemp = Layer.Attributes(_attributeName)
                ' Compatibility rule: a Boolean item needs an attribute flagged IsBoolean, a
                ' Number item needs a Double, Long, Single or Short field, and a String item
                ' needs a String field. An item whose stored value type is ecv_Value never
                ' matches, so it always ends up with no attribute here.
                If ((_valueType = ecv_ValueType.Boolean AndAlso attrTemp.IsBoolean = True) OrElse
                    (_valueType = ecv_ValueType.Number AndAlso (attrTemp.DataType = ecv_FieldType.Double OrElse
                    attrTemp.DataType = ecv_FieldType.Integer OrElse attrTemp.DataType = ecv_FieldType.Single OrElse
                    attrTemp.DataType = ecv_FieldType.SmallInteger)) OrElse (_valueType = ecv_ValueType.String AndAlso attrTemp.DataType = ecv_FieldType.String)) Then

                    ' Metadata is synchronised only when the binding changes. Finding the same
                    ' attribute again does nothing further but still counts as success.
                    If Not attrTemp Is _attribute Then
                        _attribute = attrTemp
                        If Not _attribute Is Nothing Then
                            _length = _attribute.Length
                            _decimals = _attribute.Decimals
                            ' For description, category and units, the item's non-empty text
                            ' is pushed onto the attribute and an empty one is pulled from it.
                            ' Length and decimals always come from the attribute.
                            If _description <> "" Then
                                _attribute.Description = _description
                            Else
                                _description = _attribute.Description
                            End If
                            If _category <> "" Then
                                ' The category must exist in the analysis before it is
                                ' assigned to the attribute, so it is created first when
                                ' missing.
                                If Not Me.Analysis.Categories.Contains(_category) Then Me.Analysis.Categories.NewCategory(_category)
                                _attribute.Category = _category
                            Else
                                _category = _attribute.Category
                            End If
                            If _units <> "" Then
                                _attribute.Units = _units
                            Else
                                _units = _attribute.Units
                            End If
                        End If
                    End If
                    ' True means a compatible attribute with this name exists, not that
                    ' anything changed.
                    bChanged = True
                Else
                    _attribute = Nothing
                End If
            Else
                _attribute = Nothing
            End If
        Else
            _attribute = Nothing
        End If
        ResetAttribute = bChanged
    End Function

    ''' <summary>
    ''' Returns a string representation of a value that is compatible with the model item's type.
    ''' </summary>
    ''' <param name="sInValue">The value to validate.</param>
    ''' <remarks>
    ''' The command returns an empty string if the provided value does not conform to a convertible value type.
    ''' </remarks>
    Public Function ValidateValue(ByVal sInValue As String) As String Implements ICVLUDModelItem.ValidateValue
        Try
            Dim sRet As String = ""
            ' Boolean items are judged on their value type alone. The bound field type is not
            ' consulted.
            If ValueType = ecv_ValueType.Boolean Then
                Dim bTemp As Boolean = False
                ' Boolean.TryParse accepts "true" and "false" in any case, and "yes" and "no"
                ' are handled next. Anything else, including an empty string, becomes "no".
                If Boolean.TryParse(sInValue, bTemp) Then
                    If bTemp Then
                        sRet = "yes"
                    Else
                        sRet = "no"
                    End If
                ElseIf (sInValue.ToUpper() = "YES" OrElse
                        sInValue.ToUpper() = "TRUE") Then
                    sRet = "yes"
                ElseIf (sInValue.ToUpper() = "NO" OrElse
                        sInValue.ToUpper() = "FALSE") Then
                    sRet = "no"
                Else
                    sRet = "no"
                End If
            Else
                ' With a bound attribute, the field type decides the conversion; otherwise the
                ' item's value type does.
                If Not Attribute Is Nothing Then
                    Dim eTmp As ecv_FieldType = Attribute.DataType
                    Select Case eTmp
                        Case ecv_FieldType.Double
                            Dim dTemp As Double = 0
                            ' Double.TryParse and ToString use the current culture. Example:
                            ' "3.50" gives "3.5", and "abc" gives "0".
                            If Double.TryParse(sInValue, dTemp) Then
                                sRet = dTemp.ToString
                            Else
                                sRet = "0"
                            End If
                        Case ecv_FieldType.Integer
                            Dim dTemp As Integer = 0
                            ' Integer.TryParse rejects fractions and out-of-range numbers, so
                            ' "3.5" or "3000000000" gives "0".
                            If Integer.TryParse(sInValue, dTemp) Then
                                sRet = dTemp.ToString
                            Else
                                sRet = "0"
                            End If
                        Case ecv_FieldType.SmallInteger
                            Dim dTemp As Short = 0
                            ' The Short range is -32768 to 32767, so "40000" gives "0".
                            If Short.TryParse(sInValue, dTemp) Then
                                sRet = dTemp.ToString
                            Else
                                sRet = "0"
                            End If
                        Case ecv_FieldType.Single
                            Dim dTemp As Single = 0
                            If Single.TryParse(sInValue, dTemp) Then
                                sRet = dTemp.ToString
                            Else
                                sRet = "0"
                            End If
                        Case ecv_FieldType.String
                            ' Text longer than the attribute's length is cut. Example: with
                            ' length 5, "Residential" becomes "Resid".
                            If sInValue.Length > Attribute.Length Then
                                sRet = sInValue.Substring(0, Attribute.Length)
                            Else
                                sRet = sInValue
                            End If
                        ' Field types other than the numeric and string ones yield an empty
                        ' string.
                        Case Else
                            sRet = ""
                    End Select
                Else
                    Select Case ValueType
                        Case ecv_ValueType.Number
                            Dim dTemp As Double = 0
                            If Double.TryParse(sInValue, dTemp) Then
                                sRet = dTemp.ToString
                            Else
                                sRet = "0"
                            End If
                        Case ecv_ValueType.String
                            ' Without a bound attribute, strings are not cut to the private
                            ' length.
                            sRet = sInValue
                        ' An unbound Boolean item never reaches here. An unbound ecv_Value
                        ' item has no convertible type and yields an empty string.
                        Case Else
                            sRet = ""
                    End Select
                End If
            End If
            Return sRet
        Catch
            Return ""
        End Try
    End Function

    <XmlIgnore()>
    Public ReadOnly Property Analysis() As ICVAnalysis
        Get
            If (_analysis Is Nothing AndAlso
                Not Attribute Is Nothing) Then
                _analysis = Attribute.Analysis
            End If
            Analysis = _analysis
        End Get
    End Property

    ''' <summary>
    ''' Gets the <c>CVAttribute</c> referred to by this <c>ModelAttrItem</c> object.
    ''' </summary>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    <XmlIgnore()>
    Public ReadOnly Property Attribute() As ICVAttribute Implements ICVLUDModelItem.Attribute
        Get
            ' The ID lookup wins over the name lookup. When a non-empty ID is stored, the name
            ' is never tried, so an ID that matches nothing in the layer leaves the attribute
            ' Nothing even if an attribute with the same name exists. The name lookup also
            ' requires CanRename to be True.
            If _attribute Is Nothing Then
                If Not _layer Is Nothing AndAlso
                   Not _attrID.Equals(System.Guid.Empty) Then
                    ' search in layer attribtues for matching guid value
                    For Each attr As ICVAttribute In _layer.Attributes
                        If attr.ID.Equals(_attrID) Then
                            _attribute = attr
                            Exit For
                        End If
                    Next
                ElseIf Not _layer Is Nothing AndAlso
                   _layer.Attributes.Contains(_attributeName) AndAlso
                   _canRename AndAlso
                   IsCompatibleAttribute(_layer.Attributes.Item(_attributeName)) Then
                    ' search in layer attemtes for matching attr name value
                    _attribute = _layer.Attributes.Item(_attributeName)
                    ' Storing the found attribute's ID makes later lookups go by ID, so the
                    ' binding survives a rename of that attribute in the layer.
                    _attrID = _attribute.ID
                End If
            End If
            ' Every read refreshes the cached length and decimals, so the private values only
            ' matter while no attribute is bound.
            If Not _attribute Is Nothing Then
                _length = _attribute.Length
                _decimals = _attribute.Decimals
            End If
            Attribute = _attribute
        End Get
    End Property

    ''' <summary>
    ''' Gets whether or not the <c>CVAttribute</c> exists in the analysis.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property AttributeExists() As Boolean Implements ICVLUDModelItem.AttributeExists
        Get
            Dim bRet As Boolean = False
            ' An item whose value type is ecv_Value is never reported as existing from the
            ' cached binding; it goes through ResetAttribute instead, which never accepts that
            ' type.
            If Not Attribute Is Nothing AndAlso
                Not ValueType = ecv_ValueType.Value Then
                bRet = True
            ElseIf Not Layer Is Nothing Then
                bRet = ResetAttribute()
            End If
            ' A negative answer also drops the cached attribute, so reading this property can
            ' change what Attribute returns next.
            If Not bRet Then
                _attribute = Nothing
            End If
            AttributeExists = bRet
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets whether the <c>ModelAttrItem</c> can be renamed by calling its <note type="caution"><c>Name</c> property.</note>
    ''' </summary>
    <XmlIgnore()>
    Public Property CanRename() As Boolean Implements ICVLUDModelItem.CanRename
        Get
            Return _canRename
        End Get
        Set(ByVal value As Boolean)
            _canRename = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the value of the <c>ModelAttrItem</c> as a <c>CVValue</c> object.
    ''' </summary>
    ''' <seealso cref="cvvalue"/>
    ''' <seealso cref="createvalue"/>
    <XmlIgnore()>
    Public ReadOnly Property CVValue() As ICVValue Implements ICVLUDModelItem.CVValue
        Get
            ' Built from the validated text of Value, so an invalid value arrives as "0", "no"
            ' or an empty string.
            Return (New RenmeLix.Analysis.CVValue(ValueType, Value))
        End Get
    End Property

    ''' <summary>
    ''' Gets the data type associated with the underlying <c>CVAttribute</c> object if this <c>ModelAttrItem</c> object refers to an existing attribute. If the underlying attribute is null, or if the object references a dynamic attribute, the data type is derived from the value type. 
    ''' </summary>
    ''' <seealso cref="cvattribute.datatype"/>
    <XmlIgnore()>
    Public ReadOnly Property DataType() As ecv_FieldType Implements ICVLUDModelItem.DataType
        Get
            Dim eRet As ecv_FieldType = ecv_FieldType.Double
            ' Reads the field rather than the Attribute property, so no lookup is triggered.
            ' An unresolved item reports the type derived from its stored value type. Example:
            ' an unresolved Boolean item reports a Short field.
            If Not _attribute Is Nothing Then
                eRet = _attribute.DataType
            Else
                ' ecv_Value keeps the Double default.
                Select Case _valueType
                    Case ecv_ValueType.Boolean
                        eRet = ecv_FieldType.SmallInteger
                    Case ecv_ValueType.Number
                        eRet = ecv_FieldType.Double
                    Case ecv_ValueType.String
                        eRet = ecv_FieldType.String
                End Select
            End If
            DataType = eRet
        End Get
    End Property

    ''' <summary>
    ''' Gets the icon image for this ModelAttrItem.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property DynamicImage() As System.Drawing.Image Implements ICVLUDModelItem.DynamicImage
        Get
            Dim iRet As System.Drawing.Image = Nothing
            If IsDynamic Then
                iRet = LUDResourceLoader.LoadBitmap("DynamicAttributes-16.gif")
            ElseIf (IsDynamic = False AndAlso     ' item is an attribute
                    Not Attribute Is Nothing) Then
                iRet = LUDResourceLoader.LoadBitmap("Attributes-16.gif")
            ElseIf (IsDynamic = False AndAlso    ' item is a calculated formula
                    IsFormulaBased) Then
                iRet = LUDResourceLoader.LoadBitmap("DynamicNonAttributes-16.gif")
            Else
                iRet = LUDResourceLoader.LoadBitmap("NonAttributes-16.gif")
            End If
            DynamicImage = iRet
        End Get
    End Property

    ''' <summary>
    ''' Gets whether or not the <c>ModelAttrItem</c> is based on a <c>CVAttribute</c> that is dynamically calculated by Scenario Builder design tools.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property IsDynamic() As Boolean Implements ICVLUDModelItem.IsDynamic
        Get
            Dim bRet As Boolean = False
            ' The bound attribute must implement ICVFormulaElement; otherwise DirectCast
            ' throws InvalidCastException.
            If (Not Attribute Is Nothing AndAlso
                DirectCast(Attribute, ICVFormulaElement).HasFormula) Then
                bRet = True
            End If
            IsDynamic = bRet
        End Get
    End Property

    ''' <summary>
    ''' Gets the <c>CVLayer</c> object associated with this <c>ModelAttrItem</c> object. Normally, the layer can only be set once.
    ''' </summary>
    ''' <seealso cref="cvattribute.layer"/>
    ''' <seealso cref="cvanalysiscomponent.id"/>
    <XmlIgnore()>
    Public ReadOnly Property Layer() As ICVLayer Implements ICVLUDModelItem.Layer
        Get
            ' The bound attribute's layer takes precedence over the stored layer ID. The
            ' search by ID needs an analysis.
            If _layer Is Nothing AndAlso
               Not _attribute Is Nothing Then
                'Possibly set from the Attribute
                _layer = _attribute.Layer
            ElseIf (_layer Is Nothing AndAlso
                    Not _layerID.Equals(System.Guid.Empty) AndAlso
                    Not Me.Analysis Is Nothing) Then
                'Possibly set from the ID
                For Each cvLayer As ICVLayer In Me.Analysis.Layers
                    If cvLayer.ID.Equals(_layerID) Then
                        _layer = cvLayer
                        Exit For
                    End If
                Next
            End If
            Layer = _layer
        End Get
    End Property

    ''' <summary>
    ''' Gets whether this <c>ModelAttrItem</c> is required.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property Required() As Boolean Implements ICVLUDModelItem.Required
        Get
            Return _isRequired
        End Get
    End Property

    ''' <summary>
    ''' Gets the totals attribute. If the analysis has no attribute matching this name and layer ID, it will return Nothing.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property TotalsAttribute() As ICVAttribute Implements ICVLUDModelItem.TotalsAttribute
        Get
            ' The totals attribute is searched in the same layer as the item itself. The ID
            ' lookup wins, and the name is tried only when no ID is stored and CanRename is
            ' True.
            If (_totalsAttribute Is Nothing) Then
                If Not _layer Is Nothing AndAlso
                   Not _totalsAttrID.Equals(System.Guid.Empty) Then
                    ' search in totals layer attributes for matching guid value
                    For Each attr As ICVAttribute In _layer.Attributes
                        If attr.ID.Equals(_totalsAttrID) Then
                            _totalsAttribute = attr
                            Exit For
                        End If
                    Next
                ElseIf (Not _layer Is Nothing AndAlso
                    _layer.Attributes.Contains(_totalsName) AndAlso
                    _canRename) Then
                    ' search in totals layer attemtes for matching attr name value
                    _totalsAttribute = _layer.Attributes.Item(_totalsName)
                    ' Storing the ID makes later lookups go by ID, so a renamed totals
                    ' attribute stays bound.
                    _totalsAttrID = _totalsAttribute.ID
                End If
            End If
            TotalsAttribute = _totalsAttribute
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the 128-bit class Guid of the totals <c>ICVAnalysisComponent</c> object referred to in Plan Metadata.
    ''' </summary>
    ''' <remarks>
    ''' The name of this item could change and this property would remain unchanged. 
    ''' </remarks>
    ''' <seealso cref="cvanalysiscomponent.id"/>
    ''' <seealso cref="cvanalysis.findanalysiscomponent"/>
    <XmlIgnore()>
    Public Property TotalsAttributeID() As String Implements ICVLUDModelItem.TotalsAttributeID
        Get
            Dim sID As String = ""
            If Not TotalsAttribute Is Nothing Then
                _totalsAttrID = TotalsAttribute.ID
                sID = _totalsAttrID.ToString
            ElseIf (TotalsAttribute Is Nothing AndAlso
                    _totalsAttrID.Equals(System.Guid.Empty) = False) Then
                sID = _totalsAttrID.ToString
            End If
            TotalsAttributeID = sID
        End Get
        Set(ByVal Value As String)
            Dim sGuid As String = Value.Trim
            Dim g As System.Guid = New System.Guid()
            Try
                g = New System.Guid(sGuid)
            Catch

            End Try
            ' Same rules as AttributeID. Bad text becomes Guid.Empty, and a mismatching
            ' non-empty ID drops the bound totals attribute.
            _totalsAttrID = g
            If (Not Layer Is Nothing AndAlso
                _totalsAttrID.Equals(System.Guid.Empty) = False AndAlso
                Not _totalsAttribute Is Nothing) Then
                If (_totalsAttribute.ID.Equals(_totalsAttrID) = False) Then
                    _totalsAttribute = Nothing
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the category of the totals attribute. If the analysis has no attribute matching this name and layer ID, it will set a private category.
    ''' </summary>
    ''' <seealso cref="cvelement.category"/>
    ''' <seealso cref="cvcategories"/>
    <XmlIgnore()>
    Public Property TotalsCategory() As String Implements ICVLUDModelItem.TotalsCategory
        Get
            ' Reading the totals category registers it in the analysis if it is missing.
            If Not TotalsAttribute Is Nothing Then
                _totalsCategory = TotalsAttribute.Category
                If Not Me.Analysis Is Nothing AndAlso
                   Me.Analysis.Categories.Contains(_totalsCategory) = False Then
                    Me.Analysis.Categories.NewCategory(_totalsCategory)
                End If
            End If
            TotalsCategory = _totalsCategory
        End Get
        Set(ByVal value As String)
            ' Blank input is ignored, and the totals attribute is updated only when an
            ' analysis is available.
            If value.Trim() <> "" Then
                _totalsCategory = value.Trim()
                If Not Me.Analysis Is Nothing Then
                    If Me.Analysis.Categories.Contains(_totalsCategory) = False Then
                        Me.Analysis.Categories.NewCategory(_totalsCategory)
                    End If
                    If Not TotalsAttribute Is Nothing Then
                        TotalsAttribute.Category = _totalsCategory
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets number of decimals for the totals attribute. If the analysis has no attribute matching this name and layer ID, it will set a private value
    ''' </summary>
    ''' <seealso cref="cvattribute.decimals"/>
    <XmlIgnore()>
    Public Property TotalsDecimals() As Integer Implements ICVLUDModelItem.TotalsDecimals
        Get
            If Not TotalsAttribute Is Nothing Then
                _totalsDecimals = TotalsAttribute.Decimals
            End If
            TotalsDecimals = _totalsDecimals
        End Get
        Set(ByVal value As Integer)
            ' While a totals attribute is bound, its decimals win. Negative values are
            ' ignored.
            If TotalsAttribute Is Nothing AndAlso value >= 0 Then
                _totalsDecimals = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description of the totals attribute. If the analysis has no attribute matching this name and layer ID, it will set a private description.
    ''' </summary>
    ''' <seealso cref="cvanalysiscomponent.description"/>
    <XmlIgnore()>
    Public Property TotalsDescription() As String Implements ICVLUDModelItem.TotalsDescription
        Get
            If Not TotalsAttribute Is Nothing Then
                _totalsDescription = TotalsAttribute.Description
            End If
            TotalsDescription = _totalsDescription
        End Get
        Set(ByVal value As String)
            _totalsDescription = value
            If Not TotalsAttribute Is Nothing Then
                TotalsAttribute.Description = _totalsDescription
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of the totals attribute.
    ''' </summary>
    <XmlIgnore()>
    Public Property TotalsName() As String Implements ICVLUDModelItem.TotalsName
        Get
            Dim s As String = Nothing
            If TotalsAttribute Is Nothing Then
                s = _totalsName
            Else
                s = TotalsAttribute.Name
                _totalsName = s
            End If
            TotalsName = s
        End Get
        Set(ByVal value As String)
            ' Does not drop a bound totals attribute. While one is bound, TotalsName returns
            ' that attribute's name.
            _totalsName = value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the units of the totals attribute. If the analysis has no attribute matching this name and layer ID, it will set a private units.
    ''' </summary>
    ''' <seealso cref="cvelement.units"/>
    <XmlIgnore()>
    Public Property TotalsUnits() As String Implements ICVLUDModelItem.TotalsUnits
        Get
            If Not TotalsAttribute Is Nothing Then
                _totalsUnits = TotalsAttribute.Units.Trim
            End If
            TotalsUnits = _totalsUnits
        End Get
        Set(ByVal value As String)
            _totalsUnits = value.Trim
            If Not TotalsAttribute Is Nothing Then
                TotalsAttribute.Units = _totalsUnits
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets the value type of the <c>ModelAttrItem</c> as a <c>ecv_ValueType</c> enumeration.
    ''' </summary>
    <XmlIgnore()>
    Public ReadOnly Property ValueType() As ecv_ValueType Implements ICVLUDModelItem.ValueType
        Get
            Dim eRet As ecv_ValueType = ecv_ValueType.Value
            ' Uses the field rather than the Attribute property, so reading the type never
            ' triggers a lookup.
            If Not _attribute Is Nothing Then
                Select Case _attribute.DataType
                    ' Numeric fields flagged IsBoolean are reported as Boolean; all other
                    ' numeric fields are reported as Number.
                    Case ecv_FieldType.SmallInteger, ecv_FieldType.Integer, ecv_FieldType.Single, ecv_FieldType.Double
                        If (_attribute.IsBoolean) Then
                            eRet = ecv_ValueType.Boolean
                        Else
                            eRet = ecv_ValueType.Number
                        End If
                    Case ecv_FieldType.String
                        eRet = ecv_ValueType.String
                    Case Else
                        ' Other field types give ecv_Value, which ResetAttribute never
                        ' accepts.
                        eRet = ecv_ValueType.Value
                End Select
            Else
                eRet = _valueType
            End If
            ValueType = eRet
        End Get
    End Property

    ' Same compatibility rule as ResetAttribute, based on the stored value type.
    Private Function IsCompatibleAttribute(ByVal attr As ICVAttribute) As Boolean
        Return ((_valueType = ecv_ValueType.Boolean AndAlso attr.IsBoolean = True) OrElse
            (_valueType = ecv_ValueType.Number AndAlso (attr.DataType = ecv_FieldType.Double OrElse
            attr.DataType = ecv_FieldType.Integer OrElse attr.DataType = ecv_FieldType.Single OrElse
            attr.DataType = ecv_FieldType.SmallInteger)) OrElse (_valueType = ecv_ValueType.String AndAlso attr.DataType = ecv_FieldType.String))
    End Function

    'private members
    Private _analysis As ICVAnalysis = Nothing
    Private _attribute As ICVAttribute = Nothing
    Private _attributeName As String = ""
    ''' <summary>
    ''' Guid.Empty means no ID has been stored; every lookup and setter treats it that way.
    ''' </summary>
    Private _attrID As System.Guid
    ''' <summary>
    ''' CanRename gates every by-name lookup, including the one in ResetAttribute.
    ''' </summary>
    Private _canRename As Boolean = True
    Private _canShift As Boolean = True
    Private _category As String = ""
    Private _decimals As Integer = 2
    Private _description As String = ""
    Private _formsManager As ICVFormsManager = Nothing
    Private _includeInModel As Boolean = False
    Private _isRequired As Boolean = False
    Private _isSummaryAvg As Boolean
    Private _isSummarySum As Boolean
    Private _isTemplateItem As Boolean = False
    Private _isValidated As Boolean = False
    Private _layer As ICVLayer = Nothing
    Private _layerID As System.Guid
    ''' <summary>
    ''' These defaults apply only while no attribute is bound.
    ''' </summary>
    Private _length As Integer = 50
    ''' <summary>
    ''' Compared exactly and case-sensitively in the Value setter.
    ''' </summary>
    Private _sNone As String = "(none)"
    Private _totalsAttribute As ICVAttribute = Nothing
    Private _totalsAttrID As System.Guid
    Private _totalsCategory As String = ""
    Private _totalsDecimals As Integer = 2
    Private _totalsDescription As String = ""
    Private _totalsName As String = ""
    Private _totalsUnits As String = ""
    Private _units As String = ""
    Private _validatedValue As String = ""
    Private _value As String = ""
    Private _valueType As ecv_ValueType = ecv_ValueType.Number
    Private _visible As Boolean = True
End Class
