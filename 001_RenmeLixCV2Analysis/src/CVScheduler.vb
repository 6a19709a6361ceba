Imports System.Collections

''' <summary>
''' Handles scheduling and tracing logic. This includes scheduling 
''' a set of CVElements based on their linkages. It also
''' determines whether a given element belongs to a cycle network
''' or not. Everything schedules through this class.
''' </summary>
''' <remarks></remarks>
Friend Class CVScheduler
#Region " Constructor "
    Public Sub New()
    End Sub
#End Region

    Private Shared ReadOnly Property AnalysisEvents() As ICVAnalysisEvents
        Get
            Return CVAnalysisManager.Instance.Analysis
        End Get
    End Property

#Region "Schedule"
    ''' <summary>
    ''' Returns an ordered list of CVElement objects representing the upstream branch of the given element.
    ''' This is the branch that must be calculated starting at the beginning of the collection before 
    ''' returning to the input element.
    ''' </summary>
    ''' <param name="Element"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function Schedule(ByVal Element As ICVElement) As ArrayList
        ' With a single input element, MyScheduler can report a cycle that leads back to that
        ' element.
        Dim FromElements As ArrayList = New ArrayList
        FromElements.Add(Element)
        Return MyScheduler(FromElements, True)
    End Function

    ''' <summary>
    ''' Returns an ordered list of elements that are downstream from the input set of elements.
    ''' </summary>
    ''' <param name="Elements"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function Schedule(ByVal Elements As ArrayList) As ArrayList
        Return MyScheduler(Elements, True)
    End Function
#End Region

#Region "Trace"
    ''' <summary>
    ''' Returns an ordered list of elements that are downstream from the input element.
    ''' </summary>
    ''' <param name="Element"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function Trace(ByVal Element As ICVElement) As ArrayList
        Dim FromElements As ArrayList = New ArrayList
        FromElements.Add(Element)
        Return MyScheduler(FromElements, False)
    End Function

    ''' <summary>
    ''' Returns an ordered list of elements that are downstream from the input set of elements.
    ''' </summary>
    ''' <param name="Elements"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function Trace(ByVal Elements As ArrayList) As ArrayList
        Return MyScheduler(Elements, False)
    End Function
#End Region

    ''' <summary>
    ''' Returns an ordered list of elements that are downstream from elements of the first list and upstream from elements of the second list.
    ''' </summary>
    ''' <param name="FromElements"></param>
    ''' <param name="ToElements"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function DirectSchedule(ByVal FromElements As ArrayList, ByVal ToElements As ArrayList) As ArrayList
        ' The result is the intersection of both traces, kept in the order of the forward
        ' schedule.
        Dim FromSchedule As ArrayList = MyScheduler(FromElements, True)
        Dim TheSchedule As New ArrayList
        Dim ToSchedule As ArrayList = MyScheduler(ToElements, False)
        Dim EL As ICVElement
        For Each EL In FromSchedule
            If (ToSchedule.Contains(EL)) Then
                TheSchedule.Add(EL)
            End If
        Next
        Return TheSchedule
    End Function

#Region " MyScheduler "
    ''' <summary>
    ''' In the forward direction links are walked from precedents to dependents, and in reverse the
    ''' other way round. The result lists start elements, then the ordered linked elements, then end
    ''' elements.
    ''' </summary>
    Private Shared Function MyScheduler(ByVal Elements As ArrayList, ByVal bForward As Boolean) As ArrayList
        Const ITERATION_LIMIT As Integer = 10
        Dim Schedule As New ArrayList
        Dim bHasToLink As Boolean
        Dim bHasFromLink As Boolean
        Dim oElement As ICVElement
        Dim LoggerList As New ArrayList
        Dim NewElements As New ArrayList
        Dim CldSubList As ArrayList
        Dim iFromLink As ecv_LinkType
        Dim iToLink As ecv_LinkType
        Dim Index As Integer
        Dim IterationCount As Integer  '< Potential infinite loop
        Dim oChld As ICVElement
        Dim CycleDetectMsg As String
        Dim CycleS As String
        Dim SelfReferenceError As String

        '<----- Special handling for a collection of one ------->
        Dim DetectCycleElement As ICVElement
        Dim ElementCount As Integer = Elements.Count
        ' Empty input gives an empty schedule.
        If (ElementCount = 0) Then Return Schedule
        ' Cycle detection back to the start element works only when exactly one element is given.
        If (ElementCount = 1) Then
            DetectCycleElement = CType(Elements.Item(0), ICVElement)
        Else
            '<--------------------------------------------------->
            DetectCycleElement = Nothing
        End If

        If bForward Then
            iFromLink = ecv_LinkType.Precedents
            iToLink = ecv_LinkType.Dependents
        Else
            iFromLink = ecv_LinkType.Dependents
            iToLink = ecv_LinkType.Precedents
        End If

        '<----- Sort input collection into primitives and complex (has links) ---->
        For Each oElement In Elements
            bHasFromLink = CVLinks.Instance.HasLink(oElement, iFromLink)
            bHasToLink = CVLinks.Instance.HasLink(oElement, iToLink)
            If Not bHasFromLink Then
                If Not Schedule.Contains(oElement) Then Schedule.Add(oElement)
            ElseIf Not bHasToLink Then
                If Not NewElements.Contains(oElement) Then NewElements.Add(oElement)
            Else
                If Not LoggerList.Contains(oElement) Then LoggerList.Add(oElement)
            End If
        Next

        '<----- Now collect the downstream elements of the primitives, looking
        '       for subscheduled elements ---->

        Dim bIsSubschedule As Boolean
        ' Children of start elements that have their own outgoing links need ordering. The others
        ' go at the end.
        For Each oElement In Schedule
            CldSubList = CVLinks.Instance.GetLinkElements(oElement, iToLink)
            For Each oChld In CldSubList
                bIsSubschedule = CVLinks.Instance.HasLink(oChld, iToLink)
                If bIsSubschedule Then
                    If Not LoggerList.Contains(oChld) Then LoggerList.Add(oChld)
                Else
                    If Not NewElements.Contains(oChld) Then NewElements.Add(oChld)
                End If
            Next oChld
        Next oElement

        '<----- At this point we have all the primitives in the schedule,
        '       and all the complex elements in SubSchedules, but we need to now
        '       go through and determine the true order of the complex elements
        '       by expanding the tree from each primitive until it is expanded to
        '       'infinity' ---->

        Index = 0
        IterationCount = 0
        ' LoggerList grows inside the loop, so its Count is read again on every pass.
        Do While (Index < LoggerList.Count)
            oElement = CType(LoggerList(Index), ICVElement)
            Dim SchAt As Integer = 1

            CldSubList = CVLinks.Instance.GetLinkElements(oElement, iToLink)
            For Each oChld In CldSubList
                bIsSubschedule = CVLinks.Instance.HasLink(oChld, iToLink)
                If (bIsSubschedule) Then
                    Dim ChldIndex As Integer = LoggerList.IndexOf(oChld)
                    If (ChldIndex < 0) Then
                        LoggerList.Add(oChld)
                    Else
                        Dim ForwardLogic As Boolean = True
                        ' ForwardLogic is always True, so this branch is taken only when the child
                        ' sits at or before its parent.
                        If (ForwardLogic <> (ChldIndex > Index)) Then
                            If (ForwardLogic = (ChldIndex < Index)) Then

                                'Is Circular, Throw error with elements
                                If (ChldIndex = 0) AndAlso (oChld Is DetectCycleElement) Then
                                    CycleDetectMsg = "Circular reference detected: " + DetectCycleElement.ToString()
                                    Throw New AnalysisException(CycleDetectMsg, CVErrorLevel.Warning)
                                End If
                                ' The child is moved just after its parent. For example, [B, A]
                                ' where A links to B becomes [B, A, B] and then [A, B]. Removing
                                ' the earlier copy shifts the list down, so Index drops by one to
                                ' stay on the parent. SchAt keeps several moved children in their
                                ' order.
                                LoggerList.Insert(Index + SchAt, oChld)
                                LoggerList.RemoveAt(ChldIndex)
                                Index -= 1
                                SchAt += 1
                                IterationCount += 1
                            ElseIf (ForwardLogic = (ChldIndex = Index)) Then
                                ' Self reference
                                SelfReferenceError = "??Self reference detected: " + oElement.ToString()
                                Throw New AnalysisException(SelfReferenceError, CVErrorLevel.Warning)
                            End If
                        End If
                    End If
                Else
                    If Not NewElements.Contains(oChld) Then NewElements.Add(oChld)
                End If
            Next oChld

            'cycle detection
            If (IterationCount > (ITERATION_LIMIT * LoggerList.Count)) Then
                CycleS = "Circular reference detected (excess hits): " + oElement.ToString()
                Throw New AnalysisException(CycleS, CVErrorLevel.Warning)
            End If

            Index += 1
        Loop

        Dim FullList As New ArrayList
        FullList.AddRange(Schedule)
        FullList.AddRange(LoggerList)
        FullList.AddRange(NewElements)
        Return FullList

    End Function
#End Region

#Region " DelaySchedule "
    ''' <summary>
    ''' The already delayed elements are left out, and the rest is scheduled. Elements are delayed
    ''' when there is no host layer, when they are not attributes, or when they are attributes on
    ''' another dataset. An attribute on the host dataset is delayed only if its formula refers to
    ''' the host layer. User formulas of that kind are only removed, never delayed. The ByRef list
    ''' is replaced.
    ''' </summary>
    Friend Shared Function DelaySchedule(ByVal theElements As ArrayList, ByVal theHostLayer As ICVLayer, ByRef theDelayedSchedule As ArrayList) As ArrayList
        '<--Mainly go through and remove any attributes from the full (unbreakable) schedule back into a delayed schedule ----->
        'Could say, "If its an attribute, now with a user formula and is NOT self referential then we remove it
        ' and stick it into the delay schedule"
        Dim theExecSchedule As New ArrayList
        Dim theDelayCandidates As New ArrayList
        Dim oElement As ICVElement
        For Each oElement In theDelayedSchedule
            theElements.Remove(oElement)
        Next
        theExecSchedule = Schedule(theElements)
        For Each oElement In theExecSchedule
            Dim HasToBeDelayed As Boolean
            Dim bIsUserFormula As Boolean = False
            If (theHostLayer Is Nothing) Then
                HasToBeDelayed = True
            ElseIf (oElement.Type = ecv_ElementType.Attribute) Then
                Dim oAtt As ICVAttribute = CType(oElement, ICVAttribute)
                If Not (oAtt.Layer.Dataset Is theHostLayer.Dataset) Then
                    HasToBeDelayed = True
                Else
                    HasToBeDelayed = False
                    Dim oFormula As ICVFormula = oAtt.Formula
                    If (oFormula IsNot Nothing) AndAlso Not oFormula.IsEmpty Then
                        HasToBeDelayed = CVFormulaInfo.IsFormulaSelfReferential(oAtt.Formula, theHostLayer.Name)
                    End If
                End If
                'A self-referential formula, check to see if user defined or system defined
                If (HasToBeDelayed) AndAlso oAtt.HasUserFormula AndAlso (oAtt.Layer.Dataset Is theHostLayer.Dataset) Then
                    bIsUserFormula = True
                End If
            Else
                HasToBeDelayed = True
            End If
            If (bIsUserFormula) Then
                theDelayCandidates.Add(oElement)
            ElseIf (HasToBeDelayed) Then
                theDelayedSchedule.Add(oElement)
                ' The delayed list is rescheduled after each addition to keep its link order. It
                ' can also pick up elements downstream of the new one.
                theDelayedSchedule = Schedule(theDelayedSchedule)
            End If
        Next oElement
        ' Removal happens only after the loop, because removing from theExecSchedule while
        ' enumerating it would throw.
        For Each oElement In theDelayedSchedule
            theExecSchedule.Remove(oElement)
        Next
        For Each oElement In theDelayCandidates
            theExecSchedule.Remove(oElement)
        Next
        Return theExecSchedule
    End Function
#End Region

#Region "HasAttributes"
    ''' <summary>
    ''' Returns True on the first attribute, and False for an empty list.
    ''' </summary>
    Private Shared Function HasAttributes(ByVal Schedule As ArrayList) As Boolean

        Dim oElement As ICVElement
        For Each oElement In Schedule
            If oElement.Type = ecv_ElementType.Attribute Then Return True
        Next oElement

        Return False
    End Function
#End Region

End Class
