''' <summary>
''' Holds one item template's stats, and loads every item row from the database into two shared
''' lookup tables. LoadItemStatList reads TBL_Items in Index order through modVariables.SqlConnDB
''' and copies each column into a new clsItem. It stores each clsItem in ItemStatList under its
''' Index, and stores the Index in ItemList under the lowercased Name. Lookups by index or by name
''' find only items this loader has added.
''' </summary>
Public Class clsItem
    Public Index As Integer
    Public Name As String

    ''' <summary>
    ''' Filled from the Type column by implicit conversion to the ItemType enum, so any stored
    ''' number is accepted whether or not the enum names it.
    ''' </summary>
    Public Type As ItemType
    Public Type2 As Short
    Public Weight As Short
    Public Holy As Short
    Public Inten As Short
    Public Luck As Short
    Public Looks As Short
    Public OnLooks As Short
    Public DuraMax As Integer
    Public Accuracy As Short
    Public Agility As Short
    Public AC As Short
    Public MaxAC As Short
    Public AMC As Short
    Public MaxAMC As Short
    Public DC As Short
    Public MaxDC As Short
    Public MC As Short
    Public MaxMC As Short
    Public SC As Short
    Public MaxSC As Short
    Public HP As Short
    Public MP As Short
    Public MaxHP As Short
    Public MaxMP As Short
    Public HPRecovery As Short
    Public MPRecovery As Short
    Public PoisonRecovery As Short
    Public PoisonEvasion As Short
    Public MagicEvasion As Short
    Public ASpeed As Short
    Public HPLeech As Short
    Public MPLeech As Short
    Public BWeight As Short
    Public HWeight As Short

    Public NeedType As NeedTypes
    Public NeedAmount As Short
    ''' <summary>
    ''' Long, unlike the Short stats, so it can hold the database Price value without narrowing.
    ''' </summary>
    Public Price As Long
    Public Stock As Short

End Class
Module modItem

    Public Sub LoadItemStatList()
        Dim dr As SqlClient.SqlDataReader = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Try
            Dim sSQLCode As String
            Dim tItem As clsItem
            sSQLCode = "Select * From TBL_Items Order By [Index]"
            cmd = New SqlClient.SqlCommand(sSQLCode, modVariables.SqlConnDB)
            dr = cmd.ExecuteReader
            ' Each column is converted implicitly to the field's type, so a NULL or a value too
            ' large for a Short throws and jumps to the Catch; rows read before that stay in both
            ' tables and the remaining rows are skipped.
            Do While dr.Read
                tItem = New clsItem
                tItem.Index = dr.Item("Index")
                tItem.Name = dr.Item("Name")
                tItem.Type = dr.Item("Type")
                tItem.Type2 = dr.Item("Type2")
                tItem.Weight = dr.Item("Weight")
                tItem.Holy = dr.Item("Holy")
                tItem.Inten = dr.Item("Inten")
                tItem.Luck = dr.Item("Luck")
                tItem.Looks = dr.Item("Looks")
                tItem.OnLooks = dr.Item("OnLooks")
                tItem.DuraMax = dr.Item("DuraMax")
                tItem.Agility = dr.Item("Agility")
                tItem.Accuracy = dr.Item("Accuracy")
                tItem.AC = dr.Item("AC")
                tItem.MaxAC = dr.Item("MaxAC")
                tItem.AMC = dr.Item("AMC")
                tItem.MaxAMC = dr.Item("MaxAMC")
                tItem.DC = dr.Item("DC")
                tItem.MaxDC = dr.Item("MaxDC")
                tItem.MC = dr.Item("MC")
                tItem.MaxMC = dr.Item("MaxMC")
                tItem.SC = dr.Item("SC")
                tItem.MaxSC = dr.Item("MaxSC")
                tItem.HP = dr.Item("HP")
                tItem.MaxHP = dr.Item("MaxHP")
                tItem.MP = dr.Item("MP")
                tItem.MaxMP = dr.Item("MaxMP")
                tItem.HPRecovery = dr.Item("HPRecovery")
                tItem.MPRecovery = dr.Item("MPRecovery")
                tItem.PoisonRecovery = dr.Item("PoisonRecovery")
                tItem.PoisonEvasion = dr.Item("PoisonEvasion")
                tItem.MagicEvasion = dr.Item("MagicEvasion")
                tItem.ASpeed = dr.Item("ASpeed")
                tItem.HPLeech = dr.Item("HPLeech")
                tItem.MPLeech = dr.Item("MPLeech")
                tItem.BWeight = dr.Item("BWeight")
                tItem.HWeight = dr.Item("HWeight")
                tItem.NeedType = dr.Item("NeedType")
                tItem.NeedAmount = dr.Item("NeedAmount")
                tItem.Price = dr.Item("Price")
                tItem.Stock = dr.Item("Stock")

                ' Only the first row seen for an Index is kept, and later duplicates are silently
                ' dropped.
                If Not ItemStatList.Contains(tItem.Index) = True Then ItemStatList.Add(tItem.Index, tItem)
                ' Names are keyed in lowercase, so "Sword" and "sword" collide and the row with
                ' the lower Index keeps the name.
                If Not ItemList.Contains(tItem.Name.ToLower) = True Then ItemList.Add(tItem.Name.ToLower, tItem.Index)
            Loop
            dr.Close()
            cmd.Dispose()
            ' Clearing both references stops the Finally block from closing and disposing them a
            ' second time on the normal path.
            dr = Nothing
            cmd = Nothing
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller carries on with whatever rows were
            ' loaded.
            MessageBox.Show("Reading ItemStats Failed." & vbNewLine & ex.Message)
        Finally
            ' Frees the reader and command on the exception path, where the lines above were not
            ' reached.
            If dr IsNot Nothing Then dr.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
        End Try
    End Sub
End Module
