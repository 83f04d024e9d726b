' Keeps a growable list of selectable string items in a 1-based array whose slot 0 is never
' counted, and derives value, tag and selection arrays from it. Count is the array's upper bound,
' so the item loops run from 1 to Count and each added item grows the array by one with ReDim
' Preserve. Lookups and the indexer return an empty default item instead of failing when nothing
' matches.
Imports ZENLELIX.LorvoLix.Common
Namespace Gr2D
Public Structure sSelectableList
    Public Items() As sSelectableItem
    Public Params As sParameterInTextSet
    ''' <summary>
    ''' New(3) gives Count 3, with three empty items in slots 1 to 3.
    ''' </summary>
    Public Sub New(ByVal inCount As Integer)
        ReDim Items(inCount)
    End Sub
    ''' <summary>
    ''' Returns the upper bound rather than the length because slot 0 is unused; a Nothing array
    ''' counts as 0.
    ''' </summary>
    Public Function Count() As Integer
        If Items IsNot Nothing Then
            Return Items.GetUpperBound(0)
        End If
        Return 0
    End Function
    Public Sub Add(ByVal inItem As sSelectableItem)
        Dim N As Integer
        N = Count()
        ReDim Preserve Items(N + 1)
        Items(N + 1) = inItem
    End Sub
    Public Sub Add(ByVal inVal As String, ByVal inSelected As Boolean, ByVal inTag As String)
        Add(New sSelectableItem(inVal, inSelected, inTag))
    End Sub
    ''' <summary>
    ''' With the check on, an existing item whose Value equals inVal is kept and the new one is
    ''' dropped, whatever its Selected or Tag.
    ''' </summary>
    Public Sub Add(ByVal inVal As String, ByVal inSelected As Boolean, ByVal inTag As String, ByVal inCheckDuplicate As Boolean)
        If inCheckDuplicate Then
            Dim tExists As Boolean
            tExists = False
            For I = 1 To Count()
                If Items(I).Value = inVal Then
                    tExists = True
                    Exit For
                End If
            Next
            If Not tExists Then
                Add(New sSelectableItem(inVal, inSelected, inTag))
            End If
        Else
            Add(New sSelectableItem(inVal, inSelected, inTag))
        End If

    End Sub
    ''' <summary>
    ''' Adds the value as selected, with an empty tag.
    ''' </summary>
    Public Sub Add(ByVal inVal As String)
        Me.Add(New sSelectableItem(inVal, True, ""))
    End Sub
    ''' <summary>
    ''' Reading outside 1 to Count returns a default item. Writing past Count grows the array up to
    ''' Index and leaves any skipped slots empty. Index 0 sets the uncounted slot, and negative
    ''' indexes are ignored.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As sSelectableItem
        Get
            If Index > 0 And Index <= Count() Then
                Return Items(Index)
            End If
        End Get
        Set(ByVal Value As sSelectableItem)
            If Index > 0 And Index <= Count() Then
                Items(Index) = Value
                Exit Property
            End If
            If Index >= 0 Then
                ReDim Preserve Items(Math.Max(Index, Count()))
                Items(Index) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Skips empty values. The zero-based form fills from slot 0, while the one-based form leaves
    ''' slot 0 empty: items "a", "" and "b" give "a","b" in slots 0 and 1, or in slots 1 and 2. With
    ''' no non-empty values, the zero-based result has length 0.
    ''' </summary>
    Public Function Values(ByVal isZeroBased As Boolean) As String()
        Dim N As Integer
        N = Count()

        Dim Vals() As String
        Dim tC As Integer
        Dim tN As Integer
        If isZeroBased Then
            tN = 1
            tC = -1
        Else
            tC = 0
        End If
        ReDim Vals(N - tN)
        For I = 1 To N
            If Items(I).Value <> "" Then
                tC = tC + 1
                Vals(tC) = Items(I).Value
            End If
        Next

        Values = Vals
        ReDim Preserve Values(tC)

    End Function
    ''' <summary>
    ''' Puts inSep between the values with none trailing, so "a" and "b" with ", " give "a, b"; an
    ''' empty list gives an empty string.
    ''' </summary>
    Public Function ValuesList(ByVal isZeroBased As Boolean, ByVal inSep As String) As String
        Dim VV As String()
        VV = Values(isZeroBased)
        Dim tVal As String
        tVal = ""
        Dim SP As Integer
        If isZeroBased Then
            SP = 0
        Else
            SP = 1
        End If
        For I = SP To VV.GetUpperBound(0) - 1
            tVal = tVal & VV(I) & inSep
        Next
        If VV.GetUpperBound(0) >= SP Then
            tVal = tVal & VV(VV.GetUpperBound(0))
        End If
        Return tVal
    End Function

    ''' <summary>
    ''' Slot 0 stays unused and the result is trimmed to the selected count C, so with nothing
    ''' selected only slot 0 remains.
    ''' </summary>
    Public Function SelectedValues() As String()
        Dim N As Integer
        N = Count()

        Dim Vals() As String
        Dim C As Integer

        ReDim Vals(N)
        For I = 1 To N
            If Items(I).Selected Then
                C = C + 1
                Vals(C) = Items(I).Value
            End If
        Next

        ReDim Preserve Vals(C)

        SelectedValues = Vals
    End Function
    ''' <summary>
    ''' Same layout as SelectedValues, but collects each selected item's Tag.
    ''' </summary>
    Public Function SelectedTags() As String()
        Dim N As Integer
        N = Count()

        Dim Vals() As String
        Dim C As Integer

        ReDim Vals(N)
        For I = 1 To N
            If Items(I).Selected Then
                C = C + 1
                Vals(C) = Items(I).Tag
            End If
        Next

        ReDim Preserve Vals(C)

        SelectedTags = Vals
    End Function


    ''' <summary>
    ''' Reads True when no item is unselected, which includes an empty list; setting it gives every
    ''' item the same Selected value.
    ''' </summary>
    Property SelectAll() As Boolean

        Get
            Dim tFound As Boolean = False
            For I = 1 To Count()
                If Not Items(I).Selected Then
                    tFound = True
                    Exit For
                End If
            Next
            Return Not tFound
        End Get
        Set(ByVal value As Boolean)
            For I = 1 To Count()
                Items(I).Selected = value
            Next
        End Set
    End Property
    ''' <summary>
    ''' Returns the first match; with no match, it returns a default item whose Value and Tag are
    ''' Nothing.
    ''' </summary>
    Public Function FindByValue(ByVal inVal As String) As sSelectableItem

        For I = 1 To Count()
            If Items(I).Value = inVal Then
                Return Items(I)
            End If
        Next

    End Function
    ''' <summary>
    ''' Same as FindByValue, but matches on Tag.
    ''' </summary>
    Public Function FindByTag(ByVal inTag As String) As sSelectableItem

        For I = 1 To Count()
            If Items(I).Tag = inTag Then
                Return Items(I)
            End If
        Next

    End Function


End Structure
End Namespace
