' Builds the shared Maps hashtable from the TBL_Maps table, keyed by map filename, then attaches
' door links from TBL_MapDoors. For each row, the map's size and a per-tile Boolean grid are read
' from its .Map file in Config.MapFolder. GetDoors only matches maps that are already in Maps, so
' FillMapList must run first. Rows whose file is missing are logged and skipped. A database error
' is logged and stops the load, keeping whatever maps were added before it.
Option Explicit On

Imports System.IO
Imports System.Data.SqlClient

Public Module modMap

    Public Enum LightModes
        Normal = 0
        Dawn
        Day
        Dusk
        Night
    End Enum

    Public Enum MapModes
        Normal = 0
        Safezone
        Fightzone
    End Enum

#Region "Structures"
    Structure Size
        Dim Height As Short
        Dim Width As Short
    End Structure
#End Region

#Region "Map List"
    Public Class Map
        Public MapName As String
        Public MapFilename As String
        Public MapSize As Size
        Public MapFlags(,) As Boolean

        Public Drops As Hashtable
        Public ObjectList As Hashtable

        Public LightMode As LightModes
        Public NoRecall As Boolean
        Public NoRandomMove As Boolean
        Public NoReconnect As String
        Public NoPositionMove As Boolean
        Public NeedFlag As Integer
        Public MapQuestFile As String
        Public Mining As Boolean
        Public MapMode As MapModes
        Public NeedHole As String

        Public Doors As Hashtable
        Sub New()
            Drops = New Hashtable
            ObjectList = New Hashtable
            Doors = New Hashtable
        End Sub
    End Class

    Public Sub FillMapList()
        Dim Temp As New Map
        Dim Reader As SqlDataReader
        Dim MySQLcommand As SqlCommand
        Dim Query As String

        Try
            Query = ("Select * From TBL_Maps")
            MySQLcommand = New SqlCommand(Query, SqlConnDB)
            Reader = MySQLcommand.ExecuteReader

            While Reader.Read
                Temp = New Map
                Temp.MapFilename = Trim(Reader("Filename"))

                ' A row is only loaded when its .Map file exists. Otherwise the row is logged and
                ' none of its columns are read.
                If File.Exists(Config.MapFolder & Temp.MapFilename & ".Map") Then
                    Temp.MapName = Trim(Reader("MapName"))
                    Temp.MapSize = GetWH(Config.MapFolder & Temp.MapFilename & ".Map")
                    Temp.MapFlags = GetMapData(Config.MapFolder & Temp.MapFilename & ".Map", Temp.MapSize)
                    ' LightMode and MapMode are stored as numbers and converted straight to the
                    ' enums, so 0 gives Normal in both.
                    Temp.LightMode = Reader("LightMode")
                    ' The trimmed column text is converted to Boolean by implicit conversion. Text
                    ' that cannot convert raises an error, which ends the whole load in the Catch
                    ' block.
                    Temp.NoRandomMove = Trim(Reader("NoRandomMove"))
                    Temp.NoRecall = Trim(Reader("NoRecall"))
                    If Not Reader("NoReconnect") Is DBNull.Value Then
                        Temp.NoReconnect = Reader("NoReconnect")
                    Else
                        Temp.NoReconnect = ""
                    End If
                    Temp.NoPositionMove = Trim(Reader("NoPositionMove"))
                    Temp.NeedFlag = Reader("NeedFlag")
                    If Not Reader("MapQuest") Is DBNull.Value Then
                        Temp.MapQuestFile = Reader("MapQuest")
                    Else
                        Temp.MapQuestFile = ""
                    End If
                    Temp.Mining = Trim(Reader("Mining"))
                    Temp.MapMode = Reader("MapMode")
                    If Not Reader("NeedHole") Is DBNull.Value Then
                        Temp.NeedHole = Reader("NeedHole")
                    Else
                        Temp.NeedHole = ""
                    End If

                    ' When two rows share a filename, the first row's map is kept and later ones
                    ' are dropped silently.
                    If Not Maps.Contains(Temp.MapFilename) Then
                        Maps.Add(Temp.MapFilename, Temp)
                    End If
                Else
                    AddLog("Maps", Temp.MapFilename & " file not found.")
                End If
            End While
            ' The variables are set to Nothing after closing, so the Finally block does not close
            ' the reader or dispose the command a second time on success.
            Reader.Close()
            MySQLcommand.Dispose()
            Reader = Nothing
            MySQLcommand = Nothing
        Catch ex As Exception
            AddLog("Maps", "Error loading maps.")
        Finally
            If Reader IsNot Nothing Then Reader.Close()
            If MySQLcommand IsNot Nothing Then MySQLcommand.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Width comes from the file's first two bytes and height from the next two, each pair combined
    ''' by MakeInt16.
    ''' </summary>
    Function GetWH(ByVal Map As String) As Size
        Dim WH(3) As Byte
        Dim mStr As New System.IO.FileStream(Map, IO.FileMode.Open, IO.FileAccess.Read)

        mStr.Read(WH, 0, 4)

        GetWH.Width = MakeInt16(WH(0), WH(1))
        GetWH.Height = MakeInt16(WH(2), WH(3))

        mStr.Close()

        AddLog("Maps", "Loading Map: " & Path.GetFileName(Map))
    End Function

    Function GetMapData(ByVal File As String, ByVal Mapsize As Size) As Boolean(,)
        Dim Temp() As Byte
        Dim tmp As Long
        Dim tmpStr As FileStream
        Dim X, Y As Integer
        Dim Flags(,) As Boolean
        Dim offset As Long

        ' The bounds run from 0 to Width and 0 to Height inclusive. The loops below fill only
        ' indices up to Width-1 and Height-1, so the last row and column keep the default False.
        ReDim Flags(0 To Mapsize.Width, 0 To Mapsize.Height)

        Temp = New Byte(11) {}
        tmpStr = New FileStream(File, IO.FileMode.Open)

        ' Tile records start at byte 52 and are 12 bytes each, stored with X in the outer loop.
        ' Tile (X,Y) is at 52 + (X*Height + Y)*12, so with height 100, tile (1,2) is at 52 +
        ' 102*12 = 1276.
        offset = 52
        tmpStr.Seek(offset, SeekOrigin.Begin)

        For X = 0 To (Mapsize.Width - 1)
            For Y = 0 To (Mapsize.Height - 1)
                tmpStr.Read(Temp, 0, 12)
                tmp = Make1Int16(Temp(0), Temp(1))
                ' Only the first two bytes of each record are used. A value of 32768 or more,
                ' meaning the top bit is set, marks the tile False, and any other value marks it
                ' True.
                If tmp >= 32768 Then
                    Flags(X, Y) = False
                Else
                    Flags(X, Y) = True
                End If
            Next
        Next

        tmpStr.Close()

        Return Flags
    End Function
    Public Sub GetDoors()
        Dim Temp As Map
        Dim Reader As SqlDataReader
        Dim MySQLcommand As SqlCommand
        Dim Query As String

        Try
            Query = ("Select * From TBL_MapDoors")
            MySQLcommand = New SqlCommand(Query, SqlConnDB)
            Reader = MySQLcommand.ExecuteReader

            While Reader.Read
                If Maps.Contains(Trim(Reader("MapName"))) Then
                    Temp = Maps.Item(Trim(Reader("MapName")))
                    ' Doors are keyed "X/Y" with the value "TargetMap/TargetX/TargetY", so X 10
                    ' and Y 20 give key "10/20". A second row for the same tile is ignored.
                    If Not Temp.Doors.Contains(Reader("X") & "/" & Reader("Y")) Then
                        Temp.Doors.Add(Reader("X") & "/" & Reader("Y"), Trim(Reader("TargetMap")) & "/" & Reader("TargetX") & "/" & Reader("TargetY"))
                        Maps.Remove(Trim(Reader("Mapname")))
                        Maps.Add(Trim(Reader("Mapname")), Temp)
                    End If
                End If
            End While

            Reader.Close()
            MySQLcommand.Dispose()
            Reader = Nothing
            MySQLcommand = Nothing
        Catch ex As Exception
            AddLog("Maps", "Loading doors error.")
        Finally
            If Reader IsNot Nothing Then Reader.Close()
            If MySQLcommand IsNot Nothing Then MySQLcommand.Dispose()
        End Try
    End Sub
#End Region

End Module
