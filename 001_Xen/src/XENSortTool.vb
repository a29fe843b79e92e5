' Turns XenAPI record dictionaries keyed by XenRef into lists of key/value pairs ordered by a text
' field of each record. Each public SortDictionary_ function copies its dictionary through the
' generic ConvertDictionary helper, then sorts that copy in place with the matching comparison
' function. SR, SM and Task records are ordered by name_label, and PIFs by device. The input
' dictionary is only read, never modified.
Imports System.Collections.Generic
Imports XenAPI
Imports XENBrowser

''' <summary>
''' Tools for sorting Collections and List
''' </summary>
''' <remarks></remarks>
Module XENSortTool

#Region " SR "

    Public Function SortDictionary_SR(ByVal Col As Dictionary(Of XenRef(Of SR), SR)) As List(Of KeyValuePair(Of XenRef(Of SR), SR))
        ' List mit schlüssel wert paaren
        Dim SR_List As List(Of KeyValuePair(Of XenRef(Of SR), SR)) = ConvertDictionary(Col)
        ' List.Sort is not a stable sort, so records with the same name_label may come out in any
        ' order relative to each other.
        SR_List.Sort(AddressOf CompareValueKeysSR)
        Return SR_List

    End Function

#End Region

#Region " PIF "

    ''' <summary>
    ''' Sort PIFs by device
    ''' </summary>
    ''' <param name="Col"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SortDictionary_PIF(ByVal Col As Dictionary(Of XenRef(Of PIF), PIF)) As List(Of KeyValuePair(Of XenRef(Of PIF), PIF))
        ' List mit schlüssel wert paaren
        Dim PIF_List As List(Of KeyValuePair(Of XenRef(Of PIF), PIF)) = ConvertDictionary(Col)
        PIF_List.Sort(AddressOf CompareValueKeysPIF)
        Return PIF_List

    End Function

#End Region

#Region " SM "

    Public Function SortDictionary_SM(ByVal Col As Dictionary(Of XenRef(Of SM), SM)) As List(Of KeyValuePair(Of XenRef(Of SM), SM))
        Dim SM_List As List(Of KeyValuePair(Of XenRef(Of SM), SM)) = ConvertDictionary(Col)
        SM_List.Sort(AddressOf CompareValueKeysSM)
        Return SM_List
    End Function

#End Region

#Region " Task "

    Public Function SortDictionary_Task(ByVal Col As Dictionary(Of XenRef(Of Task), Task)) As List(Of KeyValuePair(Of XenRef(Of Task), Task))
        ' List mit schlüssel wert paaren
        Dim TaskList As List(Of KeyValuePair(Of XenRef(Of Task), Task)) = ConvertDictionary(Col)
        TaskList.Sort(AddressOf CompareValueKeysTask)
        Return TaskList


    End Function

#End Region


    ' Konvertierungs Methode die ein Wörterbuch in eine Liste schlüssel - wert paar umwandelt
    Private Function ConvertDictionary(Of Key, Value)(ByVal dictionary As Dictionary(Of Key, Value)) As List(Of KeyValuePair(Of Key, Value))
        ' A dictionary's enumeration order carries no meaning, so this copy has no useful order
        ' until the caller sorts it; an empty dictionary gives an empty list.
        Dim list As New List(Of KeyValuePair(Of Key, Value))
        For Each pair As KeyValuePair(Of Key, Value) In dictionary
            list.Add(pair)
        Next
        Return list
    End Function


    Private Function CompareValueKeysSR(ByVal a As KeyValuePair(Of XenRef(Of SR), SR), ByVal b As KeyValuePair(Of XenRef(Of SR), SR)) As Integer
        ' CompareOrdinal compares character codes, so case matters: "Zeta" sorts before "alpha". A
        ' null name_label sorts before any string.
        Return String.CompareOrdinal(a.Value.name_label, b.Value.name_label)
    End Function

    Private Function CompareValueKeysPIF(ByVal a As KeyValuePair(Of XenRef(Of PIF), PIF), ByVal b As KeyValuePair(Of XenRef(Of PIF), PIF)) As Integer
        ' Device names are compared character by character, not numerically, so "eth10" sorts
        ' before "eth2".
        Return String.CompareOrdinal(a.Value.device, b.Value.device)
    End Function

    Private Function CompareValueKeysSM(ByVal a As KeyValuePair(Of XenRef(Of SM), SM), ByVal b As KeyValuePair(Of XenRef(Of SM), SM)) As Integer
        Return String.CompareOrdinal(a.Value.name_label, b.Value.name_label)
    End Function

    Private Function CompareValueKeysTask(ByVal a As KeyValuePair(Of XenRef(Of Task), Task), ByVal b As KeyValuePair(Of XenRef(Of Task), Task)) As Integer
        Return String.CompareOrdinal(a.Value.name_label, b.Value.name_label)
    End Function


End Module
