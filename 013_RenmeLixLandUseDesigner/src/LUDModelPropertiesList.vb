' Keeps a list of land-use model property sets that can be filtered by checked state or by layer,
' looked up by name and layer, and used to make model names unique within a layer. The forms
' manager, and the analysis read from it, come from the constructor or from Initialize, and
' filtered sublists are created with the same manager. GetUniqueModelName gets the other names in
' the model's layer, cleans the start name with GetBaseName, then calls AppendNumber until the
' name is free.
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI

Public Class LUDModelPropertiesList
    Inherits System.Collections.Generic.List(Of LUDModelProperties)

    Private _Analysis As RenmeLix.Analysis.ICVAnalysis
    Private _formsManager As RenmeLix.Analysis.ICVFormsManager

    Public Sub New()
        MyBase.new()
    End Sub

    ''' <summary>
    ''' Reads Analysis from the manager at once, so the manager is dereferenced here.
    ''' </summary>
    Public Sub New(ByVal FormsMgr As RenmeLix.Analysis.ICVFormsManager)
        Me.New()
        _formsManager = FormsMgr
        _Analysis = _formsManager.Analysis
    End Sub

    ''' <summary>
    ''' Sets up a list made with the parameterless constructor, which leaves both fields Nothing.
    ''' </summary>
    Public Sub Initialize(ByVal FormsMgr As RenmeLix.Analysis.ICVFormsManager)
        _formsManager = FormsMgr
        _Analysis = _formsManager.Analysis
    End Sub

    Private ReadOnly Property Analysis() As RenmeLix.Analysis.ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Private ReadOnly Property FormsManager() As ICVFormsManager
        Get
            Return _formsManager
        End Get
    End Property

    ''' <summary>
    ''' True when at least one model is not a default model; false for an empty list.
    ''' </summary>
    Public ReadOnly Property HasLUModels() As Boolean
        Get
            Dim bHasLUMs As Boolean = False

            For Each LUDModel As LUDModelProperties In Me 'models
                If Not LUDModel.DefaultModel Then
                    bHasLUMs = True 'found one
                End If
            Next

            Return bHasLUMs
        End Get
    End Property

    Private Function AppendNumber(ByVal inString As String) As String

        Return AppendNumber(inString, 0)
    End Function

    ''' <summary>
    ''' Replaces the trailing digit run with its value plus one, or adds "1" plus one when there is
    ''' none. For example "Model" gives "Model2", "Model9" gives "Model10", and "Model007" gives
    ''' "Model8" because the leading zeros are lost when the number is parsed. MaxLength 0 means no
    ''' limit.
    ''' </summary>
    Private Function AppendNumber(ByVal inString As String, ByVal MaxLength As Integer) As String

        ' find the last nondigit, adjacent to digit group at end of string
        ' return the left string concatenated with the key number

        Dim a As Integer = 0, b As Integer
        Dim sNumber As String = "1"

        inString = inString.Trim(" "c)

        b = inString.Length
        ' Walks back from the end, and "a" stops just after the last non-digit. If every character
        ' is a digit, "a" ends at 0.
        For a = b To 1 Step -1
            If Not IsNumeric(inString.Substring(a - 1, 1)) Then
                Exit For
            End If
            sNumber = inString.Substring(inString.Length - (b - a + 1))
        Next a

        ' increment number
        sNumber = (System.Numerics.BigInteger.Parse(sNumber) + 1).ToString("D")

        If MaxLength = 0 Then
            inString = inString.Substring(0, a) & sNumber
        Else
            inString = inString.Substring(0, a)
            If MaxLength > inString.Length + sNumber.Length Then
                inString += sNumber
            Else
                ' Cuts the prefix so the total is exactly MaxLength. A 50-character prefix with
                ' "2" and MaxLength 50 keeps 49 characters plus "2".
                inString = inString.Substring(0, MaxLength - sNumber.Length) & sNumber
            End If
        End If
        Return inString
    End Function 'AppendNumber         

    ''' <summary>
    ''' Returns the checked models in a new list that shares this list's forms manager.
    ''' </summary>
    Public Function GetChecked() As LUDModelPropertiesList
        Dim lstChecked As LUDModelPropertiesList = New LUDModelPropertiesList(_formsManager)


        For Each LUDModelProp As LUDModelProperties In Me
            If LUDModelProp.Checked Then
                lstChecked.Add(LUDModelProp)
            End If
        Next

        Return lstChecked

    End Function

    Private Function GetBaseName(ByVal sName As String) As String

        ' deal with whitespace-only strings
        sName = sName.Trim()

        ' A name that is empty after trimming is replaced by the localized default model name.
        If sName = "" Then
            sName = LUDResourceLoader.LoadString("str_DefaultModelName")
        End If

        ' truncate if longer than 50 characters
        If sName.Length > 50 Then
            sName = sName.Substring(0, 50)
        End If

        Return sName
    End Function

    ''' <summary>
    ''' Retrieve the LUDModelProperties that match the given name and layer.
    ''' </summary>
    ''' <param name="sModelName">string name to match.</param>
    ''' <param name="aLayer">ICVLayer to match.</param>
    ''' <returns>LUDModelProperties</returns>
    Public Function GetLUDModelProperties(ByVal sModelName As String, ByVal aLayer As RenmeLix.Analysis.ICVLayer) As LUDModelProperties
        Dim foundModelProp As LUDModelProperties = Nothing

        For Each modelProp As LUDModelProperties In Me
            ' The layer must be the same object, not just an equal one. Returns Nothing when no
            ' model matches.
            If modelProp.Name = sModelName AndAlso modelProp.Layer Is aLayer Then
                foundModelProp = modelProp
                Exit For
            End If
        Next

        Return foundModelProp

    End Function


    Public Function GetLUDLayerModels(ByVal aLayer As RenmeLix.Analysis.ICVLayer) As LUDModelPropertiesList
        Dim ldmList As LUDModelPropertiesList = Nothing

        ldmList = New LUDModelPropertiesList(_formsManager)
        For Each modelProp As LUDModelProperties In Me
            ' A Nothing layer matches every model, so the whole list is copied.
            If (aLayer Is Nothing) Then
                ldmList.Add(modelProp)
            ElseIf modelProp.Layer Is aLayer Then
                ldmList.Add(modelProp)
            End If
        Next

        Return ldmList
    End Function

    Private Function GetLUDModelNames(ByVal aLayer As RenmeLix.Analysis.ICVLayer, ByVal aModelProp As LUDModelProperties) As System.Collections.ArrayList
        Dim aList As New ArrayList

        For Each mp As LUDModelProperties In Me.GetLUDLayerModels(aLayer)
            ' Compared by reference, so a model keeps its own current name.
            If mp Is aModelProp Then
                ' skip it, as the newname can be same as this models name
            Else
                aList.Add(mp.Name)
            End If
        Next

        Return aList
    End Function


    ''' <summary>
    ''' Returns the same checked models as GetChecked, but as a plain generic list.
    ''' </summary>
    Public Function GetSelectedLUDModels() As List(Of LUDModelProperties)
        Dim selLUDMs As New List(Of LUDModelProperties)

        For Each l As LUDModelProperties In Me
            If l.Checked Then
                selLUDMs.Add(l)
            End If
        Next

        Return selLUDMs
    End Function


    Public Function GetUniqueModelName(ByVal sStartName As String, ByVal aModelProp As LUDModelProperties) As String
        Dim aLayer As RenmeLix.Analysis.ICVLayer = Nothing
        Dim newName As String = ""

        aLayer = aModelProp.Layer

        ' get names in layer
        Dim nameList As ArrayList = GetLUDModelNames(aLayer, aModelProp)

        newName = Me.GetBaseName(sStartName)
        ' Each pass increments the trailing number and keeps the result within 50 characters,
        ' matching the limit in GetBaseName.
        While (nameList.Contains(newName))
            newName = Me.AppendNumber(newName, 50)
        End While

        Return newName

    End Function

End Class
