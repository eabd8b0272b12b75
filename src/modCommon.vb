Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO
Imports System.Math
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports AspenTech.Interop.AspenIcarus
Imports AspenTech.Interop.AspenIcarus.ICAPICOM
Imports System.Object
Imports system.IO
Imports System.Runtime
Imports System.Runtime.InteropServices

Module modCommon
    Public bErrors As Boolean
    Public oXL As Microsoft.Office.Interop.Excel.Application

    Public oWB As Microsoft.Office.Interop.Excel.Workbook
    ''' <summary>
    ''' fillEquipUnitsArray reads this sheet directly, so it must be set before that call.
    ''' </summary>
    Public inputSheet As Microsoft.Office.Interop.Excel.Worksheet
    Public outputSheet As Microsoft.Office.Interop.Excel.Worksheet
    Public oRng As Microsoft.Office.Interop.Excel.Range
    Public bCloseExcelApp As Boolean

    Public startStreamRow As Integer
    Public endStreamRow As Integer
    Public startStreamCol As Integer
    Public endStreamCol As Integer
    Public startEquipRow As Integer
    Public endEquipRow As Integer
    Public startEquipCol As Integer
    Public endEquipCol As Integer
    Public startMatlManhoursAdjustmentsRow As Integer
    Public endMatlManhoursAdjustmentsRow As Integer
    Public startMatlManhoursAdjustmentsCol As Integer
    Public endMatlManhoursAdjustmentsCol As Integer
    Public startPipeBulkItemDetailRow As Integer
    Public endPipeBulkItemDetailRow As Integer
    Public startPipeBulkItemDetailCol As Integer
    Public endPipeBulkItemDetailCol As Integer
    Public startUnitOperationRow As Integer
    Public endUnitOperationRow As Integer
    Public startUnitOperationCol As Integer
    Public endUnitOperationCol As Integer

    'defining global variabls
    Public numStreams As Integer
    Public numPipeItemDetails As Integer
    Public numNewPipeItemDetails As Integer
    Public strCustomModelFile As String 'holds the custon xlm filename imbedded into the workbook
    Public strCustomModelPath As String 'prefix path of the custom xlm file
    Public Icarus As ICAPICOM.System    'declaring a new icarus system
    Public Proj As Project    'declaring a new icarus project
    Public Sim As SimCase        'declaring a new icarus sim
    Public UnitOpList As IICObjects    'declaring a new icapicom object list
    Public ProjName As String    'Holds the name of the Icarus Project File
    Public ScenarioName As String    'Holds the name of the first Scenario in Icarus Project file
    Public EquipName As String    'Holds a specific Equipment name to assign to ICARUS pipe
    Public CustomModelName As String    'Holds the pipe type name parsed from Icarus comp name
    Public EquipmentList() As String    'List of equipment names imported from input sheet
    Public customModelList() As String    'List of custom model names
    Public projectLevel As Boolean    'FLAG:  project level is being processed
    Public performForAll As Boolean    'FLAG:  given operation applies to all components/models
    Public sizeSelectionMode As Boolean    'FLAG: a model name has been selected from sizes/selections sheet
    Public sizeSelectCustomModel As String    'holds the custom model name selected by user from sizes/selections tab
    Public ECMMap As Dictionary(Of String, Dictionary(Of String, String))    'Holds a link between the custom model name and the Icarus Equipment Component Model (ECM) Name.
    Public Dispmapper As Dictionary(Of String, String)
    ''' <summary>
    ''' Only streamMaps is created here. ECMMap and Dispmapper stay Nothing until they are assigned.
    ''' </summary>
    Public streamMaps As New Dictionary(Of String, String)
    Public ModeName As String    'Holds the Mode that the tool is operating in (Project, Simulation, Access Database)
    Public strGUID As String    'Holds the GUID (Globally Unique ID) that will be used in the completed message
    Public ProjLevCompProcessed As String    'Allows the project level of processing to be skipped if already processed
    Public xml2 As System.Xml.XmlDocument    'Holds the XML data used for reading data from, and storing data to, the Custom Models.

    ''' <summary>
    ''' This is the ANSI entry point. cchBuffer is the buffer size in characters, including the
    ''' terminating null.
    ''' </summary>
    Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As String, ByVal lpszShortPath As String, ByVal cchBuffer As Integer) As Integer

    Public Function GetCommandLine(ByRef ReturnNumArgs As Integer) As String()

        Dim kk, ll, sString, chCarTocheck
        Const maxcmd = 10
        ' Arguments are stored from index 1. Index 0 is never written, and ReturnNumArgs is the
        ' highest index used.
        Dim CommandLine(maxcmd) As String
        Dim argcount = 0
        Dim new_one = False
        sString = Command()
        ll = Len(sString)
        For kk = 1 To ll
            chCarTocheck = Mid(CStr(sString), kk, 1)
            ' Spaces and tabs inside an argument are kept, and only a double quote ends it. For
            ' example, "a b" "c" gives two arguments, a b and c, while unquoted a b gives one
            ' argument, a b.
            If chCarTocheck <> " " And chCarTocheck <> vbTab And chCarTocheck <> Chr(34) Then
                If Not new_one Then
                    ' At most maxcmd (10) arguments are kept, and any text after the tenth
                    ' argument is dropped.
                    If argcount = maxcmd Then
                        Exit For
                    Else
                        argcount = argcount + 1
                        new_one = True
                    End If
                End If
                CommandLine(argcount) = CommandLine(argcount) & chCarTocheck
            Else
                If new_one Then
                    If chCarTocheck = " " Or chCarTocheck = vbTab Then
                        CommandLine(argcount) = CommandLine(argcount) & chCarTocheck
                    ElseIf chCarTocheck = Chr(34) Then
                        new_one = False
                    End If

                Else
                    ' Whitespace or a quote outside an argument is skipped.
                    new_one = False
                End If
            End If
        Next kk
        ReturnNumArgs = argcount
        GetCommandLine = CommandLine
    End Function



    Public Function GetCustomModelSlot(ByRef component As ICObject, ByRef szSlotName As String, ByRef szSlotUnit As String) As String

        ' FUNCTION:    GetCustomModelSlot
        '
        ' PURPOSE:
        '   This function returns the text value of the given slot on the given object.
        '
        ' PASSED:   component   - The Icarus Object in which to find the slot value
        '           szSlotName  - The Slot name to look for in the object
        '           szSlotUnit  - The units to look for if not ""
        '
        ' RETURNED: The text value of the slot, or "" when the slot is not found or not text
        '
        ' VARIABLE DICTIONARY (alphabetically):
        '   szRetVal    - Return value
        '   bFoundSlot  - Flag if slot is found
        '

        Dim szRetVal As String  ' Return value
        Dim bFoundSlot As Boolean   ' Flag if slot is found
        szRetVal = ""
        bFoundSlot = False
        Dim objSlot As ICAPICOM.Slot
        ' See if this slot is present on this type of object. The slot is Nothing when the object
        ' has no such slot, and the checks that follow handle that case.
        objSlot = component.ValueWithInheritance(szSlotName)
        ' Only a present, valid text slot yields a value. Numeric, unit and list slots all return
        ' "".
        If Not objSlot Is Nothing Then
            If objSlot.IsValid = True Then
                If objSlot.IsText = True Then
                    szRetVal = objSlot.Value
                    bFoundSlot = True
                End If
            End If
        End If
        If bFoundSlot = True Then 'if this slot is cabable of being processed then return the value
            GetCustomModelSlot = szRetVal
        Else
            GetCustomModelSlot = ""
        End If
        ' The return value was already set in both branches above, so releasing the local slot
        ' does not affect it.
        objSlot = Nothing   'clear the local object

    End Function

    Public Function GetSlotInfo(ByRef component As ICObject, ByRef szSlotName As String, ByRef szSlotUnit As String) As String()

        ' FUNCTION:    GetSlotInfo
        '
        ' PURPOSE:
        '   This function gets the value of the given slot on the given object as an array.
        '   When no value is found the returned array is empty.
        '   Units are converted to those specified when given.
        '
        ' PASSED:   component   - The Icarus Object in which to find the slot value
        '           szSlotName  - The Slot name to look for in the object
        '           szSlotUnit  - The units to look for if not ""
        '
        ' RETURNED: An array of slot information
        '           szSlotName  - The Name of the Slot for which the value is requested
        '           szSlotValue - The value of the slot, if requested
        '           szSlotUnit  - The units
        '
        ' VARIABLE DICTIONARY (alphabetically):
        '   szSlotValue - Value of the slot requested
        '   szRetVal    - Return value
        '   bFoundSlot  - Flag if slot is found
        '

        Dim szSlotValue As String  ' Value of the slot requested
        Dim szRetVal As String  ' Return value
        Dim bFoundSlot As Boolean   ' Flag if slot is found
        szSlotValue = ""
        szRetVal = ""
        bFoundSlot = False
        Dim objSlot As ICAPICOM.Slot
        Dim objSlotList As Object
        Dim listItem As Object
        ' See if this slot is present on this type of object.
        objSlot = component.ValueWithInheritance(szSlotName)
        If Not objSlot Is Nothing Then
            If objSlot.IsValid = True Then
                ' Lists are tested before units, so a list slot with units takes this branch. Its
                ' first two array entries are taken as value and unit.
                If objSlot.IsList = True Then
                    objSlotList = objSlot.ValueAsArray
                    If objSlot.HasUnits = True Then
                        szSlotValue = objSlotList(1)
                        szSlotUnit = objSlotList(2)
                    Else
                        Dim vallist As String = String.Empty
                        szSlotValue = ""
                        For Each listItem In objSlotList
                            vallist += listItem
                            vallist += ","
                        Next
                        ' Items are joined with commas and the trailing comma removed. For
                        ' example, items 3 and 4 give "3,4," and then "3,4".
                        If vallist.Length > 1 Then
                            szSlotValue = vallist.Substring(0, vallist.Length - 1)
                        End If

                    End If

                    bFoundSlot = True
                ElseIf objSlot.HasUnits = True Then
                    ' Str always uses a period as the decimal separator and puts a leading space
                    ' before non-negative numbers, so 5 becomes " 5".
                    szSlotValue = Str(objSlot.Value)
                    szSlotUnit = objSlot.Units
                    bFoundSlot = True
                ElseIf objSlot.IsText = True Then
                    szSlotValue = objSlot.Value
                    bFoundSlot = True
                ElseIf objSlot.IsNumeric = True Then
                    szSlotValue = objSlot.Value
                    bFoundSlot = True
                End If
            End If
        End If
        ' If necessary convert units to desired.
        If bFoundSlot And szSlotUnit <> "" Then
            szSlotValue = objSlot.ValueInUnits(szSlotUnit)
        End If
        If bFoundSlot = True Then
            ' A found slot gives three elements: name, value and unit.
            szRetVal = szSlotName & vbCrLf & szSlotValue & vbCrLf & szSlotUnit
            getSlotInfo = Split(szRetVal, vbCrLf)
        Else
            getSlotInfo = Split("", ",")
        End If
        ' Clear local object
        objSlot = Nothing

    End Function
    Public Function getBulkSlotInfo(ByRef component As ICObject, ByRef nClass As icObjectClassType, ByRef szSlotName As String) As String()
        ' PURPOSE:
        '   This function returns the value of the given slot/prop on the given object

        Dim szSlotValue As String  ' Value of the slot requested
        Dim szRetVal As String  ' Return value
        Dim bFoundSlot As Boolean   ' Flag if slot is found
        szSlotValue = ""
        bFoundSlot = False
        ' A fresh object is opened for each call, so no state carries over between calls.
        Dim objIC As ICAPICOM.ICObject = New ICAPICOM.ICObject
        If component.IsValid Then
            ' Here bFoundSlot only records that Open succeeded. If the opened object is not valid,
            ' the name is still returned with an empty value.
            bFoundSlot = objIC.Open("", nClass, component)
            If bFoundSlot Then
                If objIC.IsValid Then
                    szSlotValue = objIC.Item(szSlotName).Value
                End If
            End If
        End If
        ' Build return value
        If bFoundSlot Then
            ' The trailing comma yields a third, empty element. For example, name "X" and value
            ' "5" give {"X", "5", ""}. A value containing commas splits into extra elements.
            szRetVal = szSlotName & "," & szSlotValue & ","
            getBulkSlotInfo = Split(szRetVal, ",")
        Else
            getBulkSlotInfo = Split("", ",")
        End If
    End Function
    Public Function getUnitOperationInfo(ByRef component As ICObject, ByRef szSlotName As String, ByRef szSlotUnit As String) As String()

        ' FUNCTION:    GetUnitOperationInfo
        '
        ' PURPOSE:
        '   This function will get the unit operation information from
        '   project level properties.  The main reasons for needing this
        '   information are:
        '       1. To see what equipment lists are available.
        '       2. Identify which equipment is part of the same unit
        '          operation as piping.
        '   Since a piping item could be connected to more than one piece of
        '   equipment (ie. a mixing operation) only the nth unit operation
        '   would be used.  This is to prevent common or mixing operations
        '   as being listed in the equipment list twice.
        '
        ' PASSED:   component   - The Icarus Object in which to find the slot value
        '           szSlotName  - The Slot name to look for in the object
        '           szSlotUnit  - The units to look for if not ""
        '
        ' RETURNED: A comma-delimited list of slot information
        '           szSlotName  - The Name of the Slot for which the value is requested
        '           szSlotValue - The value of the slot, if requested
        '
        ' VARIABLE DICTIONARY (alphabetically):
        '   objICUnitOp - Instance of a unit operation object
        '   nClass      - The class of object to search for
        '   szSlotValue - Value of the slot requested
        '   szRetVal    - Return value
        '   bFoundSlot  - Flag if slot is found
        '   numUnitOps  - The number of unit operations
        '
        ' To see how many units exist we need to query based on icClassUnitOperation class
        Dim objICUnitOp As ICAPICOM.ICObject
        ' Open is called with only the parent given, so success depends on the component alone.
        objICUnitOp = New ICAPICOM.ICObject
        Dim nClass As icObjectClassType
        Dim szSlotValue As String  ' Value of the slot requested
        Dim szRetVal As String  ' Return value
        szSlotValue = ""
        Dim bFoundSlot As Boolean   ' Flag if slot is found

        Dim objICUnitOps As ICAPICOM.ICObjects
        Dim numUnitOps As Integer

        bFoundSlot = False
        If component.IsValid Then
            nClass = ICAPICOM.icObjectClassType.icClassUnitOperation
            Dim relationship As ICAPICOM.icTypeRelation = ICAPICOM.icTypeRelation.icRelationParts
            bFoundSlot = objICUnitOp.Open(, , component)
            If bFoundSlot Then
                objICUnitOps = component.Relatives(relationship, nClass)
                If Not objICUnitOps Is Nothing Then
                    numUnitOps = objICUnitOps.Count
                End If
            End If
        End If
        ' Build return value
        If bFoundSlot Then
            szRetVal = szSlotName & "," & szSlotValue & ","
            getUnitOperationInfo = Split(szRetVal, ",")
        Else
            getUnitOperationInfo = Split("", ",")
        End If
        ' Clear local object
        objICUnitOp = Nothing

    End Function
    Public Function fillSlotArray(ByRef workingSheet As Excel.Worksheet, ByRef initRowPos As Integer, ByRef initColPos As Integer) As String()

        ' FUNCTION:    FillSlotArray
        '
        ' PURPOSE:
        '   This function updates the call nodes (nodes to query in Custom Model) with the values
        '   provided on the row selected as an array.  When no values are provided in the excel file the
        '   node will contain null "".  The output array from this function is a 1 x n size array.
        '
        ' PASSED:   workingSheet    - The excel SheetName object (worksheet object)
        '           initRowPos      - The starting row number of the region of the workingSheet
        '           initColPos      - The starting Column number of the region of the workingSheet
        '
        ' RETURNED: A comma-delimited list of slot information
        '           retSlotArray    - The slot Array containing the request nodes text elements as found in the worksheet upon
        '                             cabinet activation (runtime).
        '
        ' VARIABLE DICTIONARY (alphabetically):
        '   i, ii       - Array Manipulation variables
        '   rowSpaces   - array size (returned back to caller), will equal the number of rows from initRowPos
        '   retSlotArray - String array containing the request node text from the custom model
        '

        Dim ii As Integer
        Dim rowSpaces As Integer
        ii = initRowPos
        ' Counting stops at the first empty or error cell, so the block must be contiguous. Rows
        ' below a gap are ignored.
        While (Not IsXLCVErr(workingSheet.Cells(ii, initColPos).Value) AndAlso workingSheet.Cells(ii, initColPos).Value <> "")
            rowSpaces = rowSpaces + 1
            ii = ii + 1
        End While

        Dim retSlotArray() As String
        If rowSpaces > 0 Then
            ' The array holds exactly one element per counted row, indexed from 0.
            ReDim retSlotArray(rowSpaces - 1)
        Else
            ReDim retSlotArray(1)
            retSlotArray(0) = ""
        End If
        ' Populate Slot Array with initial values
        ii = initRowPos
        Dim i As Integer
        For i = 0 To rowSpaces - 1
            If IsXLCVErr(workingSheet.Cells(ii, initColPos).Value) Then
                retSlotArray(i) = ""
            Else
                retSlotArray(i) = workingSheet.Cells(ii, initColPos).Value
            End If
            ii = ii + 1
            ' Each row read advances the frmInterface progress bar by one step.
            frmInterface.updateProgress((frmInterface.pgbProgress.Value + 1), "#")
        Next i
        ' With no rows, the result comes from splitting an empty string instead of the placeholder
        ' array above.
        If rowSpaces = 0 Then
            retSlotArray = Split("", " ")
        End If
        Return retSlotArray
    End Function

    ''' <summary>
    ''' This reads inputSheet, which must be assigned first. It reads exactly arraySize rows, blank
    ''' cells included, unlike fillSlotArray, which stops at the first blank.
    ''' </summary>
    Public Function fillEquipUnitsArray(ByRef initRowPos As Integer, ByRef initColPos As Integer, ByRef arraySize As Integer) As String()

        ' FUNCTION:    fillEquipUnitsArray
        '
        ' PURPOSE:
        '   This function reads the values of the input sheet from the given row and column
        '   into an array.  When no values are provided in the excel file the
        '   element will contain null "".  The output array from this function is a 1 x n size array.
        '
        ' PASSED:   initRowPos      - The starting row number of the region of the input sheet
        '           initColPos      - The starting Column number of the region of the input sheet
        '           arraySize       - The number of rows to read
        '
        ' RETURNED: retValArray     - The array containing the cell texts as found in the worksheet
        '
        ' VARIABLE DICTIONARY (alphabetically):
        '   i, ii       - Array Manipulation variables
        '   rowSpaces   - array size, will equal arraySize
        '   retValArray - String array containing the cell texts
        '

        Dim ii As Integer
        Dim rowSpaces As Integer
        rowSpaces = arraySize

        Dim retValArray() As String
        ' When arraySize is zero or less, the result has two elements: the first is "" and the
        ' second is left as Nothing.
        If rowSpaces > 0 Then
            ReDim retValArray(rowSpaces - 1)
        Else
            ReDim retValArray(1)
            retValArray(0) = ""
        End If
        ' Populate Slot Array with initial values
        ii = initRowPos
        Dim i As Integer
        For i = 0 To rowSpaces - 1
            If IsXLCVErr(inputSheet.Cells(ii, initColPos).Value) Then
                retValArray(i) = ""
            Else
                retValArray(i) = inputSheet.Cells(ii, initColPos).Value
            End If
            ii = ii + 1
            frmInterface.updateProgress((frmInterface.pgbProgress.Value + 1), "#")
        Next i
        Return retValArray
    End Function

    Public Function PathOf(ByRef s As String) As String

        ' FUNCTION:    PathOf
        '
        ' PURPOSE:
        '   This function gets the path for the given file (s)
        ' PASSED:   s   - The File to check
        '
        ' RETURNED: The path of the input file
        '
        ' VARIABLE DICTIONARY (alphabetically):
        '   i   - string length counter
        '   ls  - length of s
        '

        Dim i As Integer  'string length counter
        Dim ls As Integer 'length of s

        ls = Len(s)
        ' The scan runs right to left so the last backslash or slash is found. For example,
        ' "C:\data\model.xml" gives "C:\data", and "/data/model.xml" gives "/data", with no trailing separator.
        For i = ls To 1 Step -1
            If Mid(s, i, 1) = "\" Or Mid(s, i, 1) = "/" Then Exit For
        Next

        ' With no separator, or only one in the first position, the fallback "c:\" is returned.
        ' Unlike the normal result, it ends in a backslash.
        If i > 1 Then
            PathOf = Left(s, i - 1)
        Else
            PathOf = "c:\"
        End If

    End Function

    ''' <summary>
    ''' For example, "" plus "A" gives "A", and then adding "B" gives "A" &amp; vbCrLf &amp; "B".
    ''' Adding "" to an empty list leaves it empty, so the next entry gets no leading separator.
    ''' </summary>
    Public Sub AddEntryToList(ByRef szList As String, ByRef szEntry As String)

        ' PROCEDURE:    AddEntryToList
        '
        ' PURPOSE:
        '   This procedure either sets or adds to a string in order to create a line-separated list
        '
        ' PASSED:   szList    - Current List
        '           szEntry   - Entry to add to the list
        '

        If szList = "" Then
            szList = szEntry
        Else
            szList = szList & vbCrLf & szEntry
        End If
    End Sub

    ''' <summary>
    ''' For example, "A" plus "B" gives "A,B". An entry containing a comma cannot be recovered later
    ''' by splitting the list on commas.
    ''' </summary>
    Public Sub AddEquipEntryToList(ByRef szList As String, ByRef szEntry As String)

        ' PROCEDURE:    AddEquipEntryToList
        '
        ' PURPOSE:
        '   This procedure either sets or adds to a string in order to create a COMMA-separated list
        '
        ' PASSED:   szList    - Current List
        '           szEntry   - Entry to add to the list
        '

        If szList = "" Then
            szList = szEntry
        Else
            szList = szList & "," & szEntry
        End If
    End Sub


    Public Function getBlockValue(ByRef node As Xml.XmlNode, ByRef nodeVal As String) As String

        ' FUNCTION:    getBlockValue
        '
        ' PURPOSE:
        '   This function selects and gets the value (inner text) of the given custom model
        '   when provided with an xml node that is selected beforehand.
        '
        ' PASSED:   node    - A windows system level XmlNode Object containing the xml elements
        '                     of a custom model ECM.
        '           nodeVal - A String containing the name of the node to use (search node)
        '
        ' RETURNED: getBlockValue - A string containing the node values text.
        '
        ' VARIABLE DICTIONARY (alphabetically):
        '   node        - A windows system level XmlNode Object containing the xml elements
        '                     of a custom model ECM.
        '   nodeVal         - A String containing the name of the node to use (search node)
        '

        'Get the value of the current selected node.
        'This code block should select the desired node from the custom model
        On Error GoTo errHandler
        ' nodeVal is an XPath relative to node. A missing node, a Nothing node or an invalid path
        ' all give "", so an absent node cannot be told apart from an empty one.
        getBlockValue = node.SelectSingleNode(nodeVal).InnerText
        Exit Function
errHandler:
        getBlockValue = ""
    End Function

    Public Function getNodeValue(ByRef node As Xml.XmlNode) As String

        ' FUNCTION:    getNodeValue
        '
        ' PURPOSE:
        '   This function selects and gets the value (inner text) of the given custom model
        '   when provided with an xml node that is selected beforehand.
        '
        ' PASSED:   node    - A windows system level XmlNode Object containing the xml elements
        '                     of a custom model ECM.
        '
        ' RETURNED: getNodeValue - A string containing the node values text.
        '
        ' VARIABLE DICTIONARY (alphabetically):
        '   node        - A windows system level XmlNode Object containing the xml elements
        '                     of a custom model ECM.
        '

        'Get the value of the current selected node.
        'This code block should select the desired node from the custom model
        On Error GoTo errHandler
        ' A Nothing node gives "" through the handler.
        getNodeValue = node.InnerText
        Exit Function
errHandler:
        getNodeValue = ""
    End Function

    Public Function getNodeList(ByRef xmlDocument As Xml.XmlDocument, ByRef strEquipNodeName As String) As String()

        ' FUNCTION:    getNodeList
        '
        ' PURPOSE:
        '   This function selects and gets the all the unique elements (inner text) of a
        '   nodename  when provided with an xml node that is selected beforehand.
        '
        ' PASSED:   xml             - A windows system level XmlDoc Object containing the
        '                             entire custom model.
        '           strEquipNodeName- A String containing the name of the node which will
        '                             be used to gather the list of all elements contained within.
        '
        ' RETURNED: getNodeList     - A string containing the node values text of
        '                             every node with that name in the custom model delimited
        '                             by commas.
        ' VARIABLE DICTIONARY (alphabetically):
        '   xml             - A windows system level XmlDoc Object containing the
        '                             entire custom model.
        '   strEquipNodeName- A String containing the name of the node which will
        '                             be used to gather the list of all elements contained within.
        '   xmlnl           - Windows level XmlNodeList Collection, used to gather a list of nodes from
        '                     the xmldocument Object (xml)
        '   getNodeList     - A string containing the node values text of
        '                             every node with that name in the custom model delimited
        '                             by commas.


        'Get the value of the current selected node.
        'This code block should select the desired node from the custom model

        On Error GoTo errHandler
        Dim szList As String = ""
        ' strEquipNodeName is an XPath evaluated against the whole document. Every match
        ' contributes its Name attribute in document order, duplicates included.
        Dim xmlnl As Xml.XmlNodeList = xmlDocument.SelectNodes(strEquipNodeName)
        Dim i As Integer
        For i = 0 To xmlnl.Count - 1
            ' A match without a Name attribute raises an error here. The handler then discards the
            ' entire list, not just that entry.
            Dim retNode As Xml.XmlNode = xmlnl.Item(i).SelectSingleNode("@Name")
            Dim curInnerText As String = retNode.InnerText
            ' Names containing commas split into several entries at the Split below.
            AddEquipEntryToList(szList, curInnerText)
            retNode.InnerText = curInnerText
        Next
        ' The list is split on the same comma used to build it, so the entry count equals the
        ' match count only when no name contains a comma.
        getNodeList = If(szList = "", New String() {}, Split(szList, ","))
        Exit Function
errHandler:
        getNodeList = New String() {}
    End Function


    Public Function getCurrentNodeAttribute(ByRef xmlDocument As Xml.XmlDocument, ByRef attrName As String) As String

        ' FUNCTION:    getCurrentNodeAttribute
        '
        ' PURPOSE:
        '   This function selects and gets the value (inner text) of the given node or attribute
        '   in the given xml document.
        '
        ' PASSED:   xmlDocument - A windows system level XmlDoc Object containing the
        '                         entire custom model.
        '           attrName    - The path of the node or attribute to read.
        '
        ' RETURNED: getCurrentNodeAttribute - A string containing the node values text.
        '
        On Error GoTo errHandler
        ' attrName is an XPath from the document root, such as "API/@version". A missing match
        ' gives "".
        Dim retNodeValue As String = xmlDocument.SelectSingleNode(attrName).InnerText
        getCurrentNodeAttribute = retNodeValue
        Exit Function
errHandler:
        getCurrentNodeAttribute = ""
    End Function

    Public Sub selectNode(ByRef xmlDocument As Xml.XmlDocument, ByRef node As Xml.XmlNode, ByRef strNodeName As String)

        ' PROCEDURE:    selectNode
        '
        ' PURPOSE:
        '   Given an xml document this subroutine will select and return an xml node
        '   the strNodeName string should contain the name of the xml node to be extracted.
        '
        ' PASSED:   xml             - A windows system level XmlDoc Object containing the
        '                             entire custom model.
        '           node        - A windows system level XmlNode Object containing the xml elements
        '                         of a custom model ECM.
        '           strNodeName - the name of the node to search for, return value is the given
        '                         node in a custom model object.
        '
        '
        '
        'A : selected node from the top level xmlObject called XML, allows the user to know the
        'current level that each xml function is working on (self referential to the object)
        'strNodeName selects the required node (actual value to be obtained)
        'Get the value of the current selected node.
        'This code block should select the desired node from the custom model
        On Error GoTo errHandler
        ' A path with no match sets node to Nothing. An invalid path raises an error instead and
        ' leaves the caller's node unchanged.
        node = xmlDocument.SelectSingleNode(strNodeName)
        Exit Sub
errHandler:
    End Sub
    Public Function getXMLVersion(ByRef xml As Xml.XmlDocument) As String

        On Error GoTo errHandler
        ' A document without an API root carrying a version attribute reports "0".
        getXMLVersion = xml.SelectSingleNode("API/@version").InnerText
        Exit Function
errHandler:
        getXMLVersion = "0"
    End Function
    Public Function GetShortName(sLongFileName As String) As String
        ' converts a long path to it's short path
        ' (which apparently prevents it from being
        '  mangled by String functions.)
        Dim lRetVal As Integer
        Dim sShortPathName As String

        'STEP 1: Prepare the variable to
        'receive the short path name:
        sShortPathName = Space(255)

        'STEP 2: Call the function passing
        'the variables requiring the short
        'path and setting the short path
        'length value. The function returns
        'the new length which is also the
        'short path value; the short path is,
        'however, returned truncated with a
        '<null> character at the end so the
        'length isn't quite the same as the
        'length of the string returned. If
        'the sShortPathName variable returned
        'by the function has been set to 'nulls'
        'then the function failed.

        lRetVal = GetShortPathName(sLongFileName, sShortPathName, Len(sShortPathName))

        'STEP 3: Strip away the extra
        'characters from the returned
        'value associated with variable
        'using the length value returned.
        GetShortName = Left(sShortPathName, lRetVal)
    End Function

    ' FUNCTION:    CreateExcelAppInstance
    '
    ' PURPOSE:
    '   This function starts Excel into oXL and hands its workbook closing to the form
    '
    ' RETURNED: True if Excel was started, False otherwise
    '
    Public Function CreateExcelAppInstance() As Boolean
        On Error GoTo errHandler
        oXL = CreateObject("Excel.Application")
        AddHandler oXL.WorkbookBeforeClose, AddressOf frmInterface.AppEvent_WorkbookBeforeClose
        CreateExcelAppInstance = True
        Exit Function
errHandler:
        MsgBox("Could not start Microsoft Excel", MsgBoxStyle.Critical, "Excel Error")
        CreateExcelAppInstance = False
    End Function

    ' FUNCTION:    IsXLCVErr
    '
    ' PURPOSE:
    '   This function checks for an Excel error in a cell
    '
    ' PASSED:   obj - object to check
    '
    ' RETURNED: True if a XlCVError is found, False otherwise
    '
    Public Function IsXLCVErr(obj As Object) As Boolean
        ' Excel interop returns numbers as Double and error cells as Integer codes, so an Integer
        ' value marks an error. An empty cell arrives as Nothing and gives False.
        If TypeOf obj Is Integer Then IsXLCVErr = True Else IsXLCVErr = False
    End Function

End Module
