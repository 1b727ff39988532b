' Parses a string holding one or more concatenated XML scan documents into a table of device
' values keyed by column, then loads it into a DataGridView. BindToGrid is the public entry point
' and calls ParseScanData. ParseScanData splits the string at each XML declaration, collects item
' names from every document as columns, counts devices, allocates blank rows and fills them one
' document at a time. columnData, columnNames, deviceCount and currentRow are shared state that
' each parse rebuilds, and columnData is emptied again after binding.
Imports System.Xml

Public Class ScanDataTable

    ''' <summary>
    ''' Maps each column name to one value per device row, and every list is sized to deviceCount
    ''' before filling starts.
    ''' </summary>
    Private columnData As Dictionary(Of String, List(Of String))
    Private deviceCount As Integer
    Private columnNames As List(Of String)
    ''' <summary>
    ''' Next row to fill, carried across documents so that devices from later documents continue
    ''' after the earlier ones.
    ''' </summary>
    Private currentRow As Integer

    Public Sub New()
        columnData = New Dictionary(Of String, List(Of String))
        columnNames = New List(Of String)
    End Sub

    Private Sub ParseScanData(ByVal scanXml As String)
        deviceCount = 0
        currentRow = 0
        columnData.Clear()
        columnNames.Clear()

        Dim documents As New List(Of String)

        Dim nextStart As Integer = 0
        Dim start As Integer = 0
        Dim documentIndex As Integer = 0
        Try
            Do Until nextStart < 0
                ' Searching from start+1 skips the declaration that opens the current piece, and
                ' the substring stops one character before the next declaration. When no further
                ' declaration exists, nextStart becomes -1, the remainder is taken and the loop
                ' ends.
                nextStart = scanXml.IndexOf("<?xml", start + 1)
                If nextStart > 0 Then
                    documents.Insert(documentIndex, scanXml.Substring(start, nextStart - 1 - start))
                Else
                    documents.Insert(documentIndex, scanXml.Substring(start))
                End If
                start = nextStart
                documentIndex += 1
            Loop
        Catch

        End Try
        'parse out devices for deviceids in file
        For Each document As String In documents
            CollectColumnNames(document)
        Next

        columnNames.Sort() 'uber uber cool
        ' Inserting DeviceID and then Scantime at index 0 puts Scantime first, DeviceID second and
        ' the sorted item names after them.
        columnNames.Insert(0, "DeviceID")
        columnNames.Insert(0, "Scantime")

        'count the number of devices in the file
        Dim devicePosition As Integer = 0
        deviceCount = 0
        Do Until devicePosition < 0
            ' Counts "<Device>" across the whole input rather than per document. For example, two
            ' documents with three devices each give a deviceCount of 6. A Device element written
            ' with attributes would not match this text.
            devicePosition = scanXml.IndexOf("<Device>", devicePosition + 1)
            If devicePosition <> -1 Then
                deviceCount += 1
            End If
        Loop

        InitializeColumns()
        currentRow = 0
        'created a blank array large enough for how many devices should show up in the list
        'put data into the array for ap
        For Each documentXml As String In documents
            FillDeviceRows(documentXml)
        Next

    End Sub

    Public Sub BindToGrid(ByVal scanXml As String, ByRef grid As DataGridView)
        'if a total of 5 files come off the machine, 3 deviceid's will be in each file...
        ParseScanData(scanXml)
        grid.Rows.Clear()
        grid.Columns.Clear()
        ' Grid columns follow the dictionary's enumeration order, which is built from columnNames.
        For Each column As KeyValuePair(Of String, List(Of String)) In columnData
            Dim columnIndex As Integer = grid.Columns.Add(column.Key, column.Key)
        Next

        Try
            For row As Integer = 0 To deviceCount - 1
                Dim rowValues As New List(Of String)
                For Each column As KeyValuePair(Of String, List(Of String)) In Me.columnData
                    Try
                        ' A list that is missing or too short raises here, and the catch leaves an
                        ' empty cell.
                        If column.Value.Item(row).Length > 0 Then
                            rowValues.Add(column.Value.Item(row))
                        Else
                            rowValues.Add("")
                        End If
                    Catch
                        rowValues.Add("")
                    End Try
                Next
                Try
                    Dim rowIndex As Integer = grid.Rows.Add(rowValues.ToArray())
                Catch
                End Try
            Next
        Catch
        End Try

        ' so if we scan one device and the xml file has 5 devices in it, we prevent these empty columns. 
        If columnData.Count < 3 Then grid.Columns.Clear()
        ' The table is emptied after binding, so parsed values are not kept between calls.
        columnData.Clear()

    End Sub

    Private Sub InitializeColumns()
        For Each columnName As String In columnNames
            Try
                Dim values As New List(Of String)
                For index As Integer = 0 To deviceCount - 1
                    values.Add("")
                Next
                ' A name that is already present, such as an item called DeviceID, makes Add
                ' throw, and the catch skips it so the existing list is kept.
                columnData.Add(columnName, values)
            Catch
            End Try
        Next
    End Sub

    Private Sub CollectColumnNames(ByVal documentXml As String)
        Try
            ' Any occurrence of the text ScanData, not only a root element, selects the path
            ' rooted at ScanData.
            Dim isScanData As Boolean = documentXml.Contains("ScanData")
            Dim document As New XmlDocument
            ' Setting XmlResolver to Nothing stops the document from fetching external DTDs or
            ' entities while it loads.
            document.XmlResolver = Nothing
            document.InnerXml = documentXml
            Dim items As XmlNodeList
            If isScanData Then
                items = document.SelectNodes("ScanData/Devices/Device/Data/item")
            Else
                items = document.SelectNodes("Devices/Device/Data/item")
            End If

            For Each item As XmlNode In items
                ' An item without a name attribute throws here, and the catch ends collection for
                ' the rest of this document.
                If Not Me.columnNames.Contains(item.Attributes.GetNamedItem("name").Value.ToString) Then
                    ' Insertion order does not matter because ParseScanData sorts the list
                    ' afterwards.
                    Me.columnNames.Insert(0, item.Attributes.GetNamedItem("name").Value.ToString)
                End If
            Next
        Catch

        End Try
    End Sub
    Private Sub FillDeviceRows(ByVal documentXml As String)
        Dim document As New XmlDocument
        document.XmlResolver = Nothing
        ' No Try surrounds this load, so a piece that is not well-formed XML raises out through
        ' ParseScanData to the caller of BindToGrid.
        document.InnerXml = documentXml
        Dim devices As XmlNodeList
        If documentXml.Contains("ScanData") Then
            devices = document.SelectNodes("ScanData/Devices/Device")
        Else
            devices = document.SelectNodes("Devices/Device")
        End If
        Dim count As Integer = devices.Count
        If count > 0 Then
            ' firstRow lets row - firstRow index this document's devices from 0, while row
            ' addresses the shared table.
            Dim firstRow As Integer = currentRow
            For row As Integer = currentRow To (currentRow + count - 1)
                'they all should have scan time, then for deviceid, it will add 5 items with same scantime, good enough
                'stuff time and deviceid first, as we expect them to be in every file
                Try
                    ' Takes the first child of Device as the scan time and the second as the
                    ' device id, by position rather than by name.
                    columnData.Item("Scantime").Item(row) = devices(row - firstRow).ChildNodes(0).InnerText
                    columnData.Item("DeviceID").Item(row) = devices(row - firstRow).ChildNodes(1).InnerText
                Catch
                End Try
                'then all the other stuff
                Try
                    For Each item As XmlNode In devices(row - firstRow).Item("Data")
                        Try
                            If item.Name.Length > 0 Then
                                ' Item names that were not collected as columns, and rows past
                                ' deviceCount, throw here and are skipped one by one.
                                columnData.Item(item.Attributes.GetNamedItem("name").Value).Item(row) = item.InnerText
                            End If
                        Catch
                        End Try
                    Next
                Catch
                End Try
                ' Advances once per device even when its values failed, which keeps later devices
                ' aligned with their rows.
                currentRow += 1
            Next
        End If
    End Sub

End Class
