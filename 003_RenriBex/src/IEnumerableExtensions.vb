' Adds lazy sequence helpers. Join packs items' string forms into joined strings that each fit a
' character limit, handing the work to the private FetchInRange. Batch cuts a sequence into
' fixed-size lists, Detailed tags each element with its index and first/last flags, and
' TakeWhileAggregate stops once a running value fails a test.
Imports System.Runtime.CompilerServices

Public Module IEnumerableExtensions

        ''' <summary>
        ''' A single item longer than characterLimit is still returned on its own, and a Nothing
        ''' separator throws at the call on separator.Length.
        ''' </summary>
        <Extension()>
        Public Function Join(Of T)(ByVal collection As IEnumerable(Of T), ByVal characterLimit As Integer, Optional ByVal separator As String = ",") As IEnumerable(Of String)
            Return collection.FetchInRange(characterLimit, separator.Length, separator)
        End Function

        Public Structure IterationElement(Of T)

            Property Index As Integer
            Property IsFirst As Boolean
            Property IsLast As Boolean
            Property Value As T

            Public Sub New(ByVal index As Integer, ByVal value As T, ByVal isFirst As Boolean, ByVal isLast As Boolean)
                Me.Index = index
                Me.IsFirst = isFirst
                Me.IsLast = isLast
                Me.Value = value
            End Sub

        End Structure


        ''' <summary>
        ''' Five items with batchSize 2 give [1,2], [3,4], [5]; a batchSize of 0 never matches a
        ''' non-empty count, so everything lands in the one final batch.
        ''' </summary>
        <Extension()>
        Public Iterator Function Batch(Of T)(ByVal collection As IEnumerable(Of T), ByVal batchSize As Integer) As IEnumerable(Of IEnumerable(Of T))
            Dim nextbatch As New List(Of T)(batchSize)
            For Each item In collection
                nextbatch.Add(item)
                If nextbatch.Count = batchSize Then
                    Yield nextbatch
                    ' A new list rather than Clear keeps the batch already handed out unchanged.
                    nextbatch = New List(Of T)(batchSize)
                End If
            Next
            If nextbatch.Count > 0 Then Yield nextbatch
        End Function

        <Extension()>
        Public Iterator Function Detailed(Of T)(source As IEnumerable(Of T)) As IEnumerable(Of IterationElement(Of T))
            ' Because this is an iterator, the null check fires on first enumeration, not at the
            ' call.
            If source Is Nothing Then
                Throw New ArgumentNullException("source")
            End If
            Using enumerator = source.GetEnumerator()
                Dim isElementFirst As Boolean = True
                Dim hasNext = enumerator.MoveNext()
                Dim index As Integer = 0
                Do While hasNext
                    Dim current As T = enumerator.Current
                    ' Moving ahead before yielding is how IsLast is known: for a, b it yields (0,
                    ' a, first) then (1, b, last), and a single element is both.
                    hasNext = enumerator.MoveNext()
                    Yield New IterationElement(Of T)(index, current, isElementFirst, Not hasNext)
                    isElementFirst = False
                    index += 1
                Loop
            End Using
        End Function

        <Extension()>
        Public Iterator Function TakeWhileAggregate(Of TSource, TAccumulate)(source As IEnumerable(Of TSource), seed As TAccumulate, func As Func(Of TAccumulate, TSource, TAccumulate), predicate As Func(Of TAccumulate, Boolean)) As IEnumerable(Of TSource)
            Dim aggregateValue As TAccumulate = seed
            For Each element In source
                ' The running value includes the current element before the test, and the failing
                ' element is dropped and ends the loop: summing 2, 2, 3 under a limit of 5 yields
                ' 2 and 2.
                aggregateValue = func(aggregateValue, element)
                If Not predicate(aggregateValue) Then Exit For
                Yield element
            Next
        End Function

        <Extension()>
        Private Iterator Function FetchInRange(Of T)(ByVal collection As IEnumerable(Of T), ByVal characterLimit As Integer, ByVal separationLength As Integer, ByVal separator As String) As IEnumerable(Of String)
            Dim listLine As New List(Of String)
            Dim groupInRange As New List(Of String)
            ' Starting at minus the separator length makes total equal the joined length. For
            ' limit 5 with "ab","cd","ef": 2, then 5; 8 would pass it, so "ab,cd" is yielded
            ' and "ef" starts the next group.
            Dim total As Integer = 0 - separationLength
            For Each element In collection
                Dim strElement As String = element.ToString()
                Dim strSize As Integer = strElement.Length + separationLength
                ' The Count check lets an item longer than the limit start a group alone: with
                ' limit 3, "abcd" is yielded by itself.
                If total + strSize > characterLimit AndAlso groupInRange.Count > 0 Then
                    listLine.AsEnumerable()
                    total = 0 - separationLength
                    Yield String.Join(separator, groupInRange)
                    groupInRange = New List(Of String)
                End If
                total += strSize
                groupInRange.Add(strElement)
            Next
            ' An empty collection leaves no group here, so nothing more is yielded.
            If groupInRange.Count > 0 Then Yield String.Join(separator, groupInRange)
        End Function
    End Module
