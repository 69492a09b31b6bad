''' <summary>
''' Sends each pair of strings from Add to up to three places: a new row in a DataGridView, a
''' tab-joined line in an ArrayList, and Excel cells through ExportManager.ExcelManager.
''' </summary>
Public Class LineManager
    Private m_DataGrid As DataGridView = Nothing
    Private m_DataGridRows As DataGridViewRowCollection = Nothing
    Private m_PrintArrayList As ArrayList = Nothing
    Private m_UseExcelManager As Boolean = False

    Public Property UseExcelManager() As Boolean
        Get
            UseExcelManager = m_UseExcelManager
        End Get
        Set(ByVal Value As Boolean)
            m_UseExcelManager = Value
        End Set
    End Property

    Public Property DataGrid() As DataGridView
        Get
            DataGrid = m_DataGrid
        End Get
        Set(ByVal Value As DataGridView)
            m_DataGrid = Value
            ' The row collection is cached with the grid, so the value must not be Nothing:
            ' reading Rows from Nothing throws.
            m_DataGridRows = Value.Rows
        End Set
    End Property

    Public Property PrintArrayList() As ArrayList
        Get
            PrintArrayList = m_PrintArrayList
        End Get
        Set(ByVal Value As ArrayList)
            m_PrintArrayList = Value
        End Set
    End Property

    Public Sub Add(ByVal Token1 As String, ByVal Token2 As String)
        ' m_DataGridRows is set only by the DataGrid setter, so checking the grid also covers the
        ' rows.
        If m_DataGrid Is Nothing Then
        Else
            m_DataGridRows.Add(New Object() {Token1, Token2})
        End If
        If m_PrintArrayList Is Nothing Then
        Else
            m_PrintArrayList.Add(Token1 & vbTab & Token2)
        End If
        ' ExportManager.ExcelManager must already exist, as set up by InitializeExcel, before this
        ' flag is turned on.
        If UseExcelManager Then
            ExportManager.ExcelManager.WriteToCells(Token1, Token2)
        End If
    End Sub
End Class
