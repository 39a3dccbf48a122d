''' <summary>
''' Draws the outline boxes that mark the current selections, reading only shared global state.
''' Screen = 1 gives in-game highlights for inventory, equipment and belt slots, and Screen = 0 with
''' Background gives menu highlights. Each box goes through Engine.DrawBox as left, right, top and
''' bottom edges, then a 1.0 line width and a colour. Most positions are offsets from a GUI window's
''' X and Y, so those boxes move with their window.
''' </summary>
Module Shapes
    Public Sub DrawShapes()
        'Chat Bar:
        If Screen = 1 Then
            ' Black box over the fixed area 660–799 by 0–140 whenever MiniMapOption is non-zero;
            ' it ignores any window position.
            If Not Map.MiniMapOption = 0 Then Engine.DrawBox(660, 799, 0, 140, 1.0F, System.Drawing.Color.FromArgb(0, 0, 0))
            ' Only the visible, topmost window gets a highlight, and none while a drag is active,
            ' so a hidden or covered window never shows a stray outline.
            If GUI(11).Visible = True And GUIOnTop = 11 And DragOn = False Then
                ' Slots are 38 pixels apart from an inset of 19,71; for InventoryX = 2, InventoryY
                ' = 1 the box spans X+95 to X+133 and Y+109 to Y+147.
                If InventorySelect = True Then Engine.DrawBox(GUI(11).X + 19 + InventoryX * 38, GUI(11).X + 19 + (InventoryX + 1) * 38, GUI(11).Y + 71 + InventoryY * 38, GUI(11).Y + 71 + (InventoryY + 1) * 38, 1.0F, Color.FromArgb(255, 255, 255))
            End If
            If GUI(10).Visible = True And GUIOnTop = 10 And DragOn = False Then
                ' These globals are used as they stand, without adding GUI(10).X or Y.
                If EquipSelect = True Then Engine.DrawBox(EquipSelectX, EquipSelectX + EquipSelectWidth, EquipSelectY, EquipSelectY + EquipSelectHeight, 1.0F, Color.FromArgb(255, 255, 255))
            End If
            If GUI(19).Visible = True And GUIOnTop = 19 And DragOn = False Then
                If BeltSelect = True Then Engine.DrawBox(BeltSelectX, BeltSelectX + 35, BeltSelectY, BeltSelectY + 35, 1.0F, Color.FromArgb(255, 255, 255))
            End If
        End If
        'Select server box:
        If Background = 0 And Screen = 0 Then
            ' The box matching SelectBox is yellow and the other grey; any other value draws
            ' neither.
            If SelectBox = 0 Then
                Engine.DrawBox(478, 631, 573, 586, 1.0F, Color.FromArgb(255, 255, 0))
                Engine.DrawBox(638, 791, 573, 586, 1.0F, Color.FromArgb(150, 150, 150))
            ElseIf SelectBox = 1 Then
                Engine.DrawBox(478, 631, 573, 586, 1.0F, Color.FromArgb(150, 150, 150))
                Engine.DrawBox(638, 791, 573, 586, 1.0F, Color.FromArgb(255, 255, 0))
            End If
        ElseIf Background = 1 And Screen = 0 And GUI(4).Visible = True Then
            ' One yellow 135 by 14 box at offset 71,107, drawn whenever GUI(4) is visible.
            Engine.DrawBox(GUI(4).X + 71, GUI(4).X + 71 + 135, GUI(4).Y + 107, GUI(4).Y + 107 + 14, 1.0F, Color.FromArgb(255, 255, 0))
        ElseIf Background = 2 And Screen = 0 Then
            ' Nine 14-pixel rows inside GUI(1): the row equal to SelectBox is yellow, the rest
            ' dark grey. Rows 0–4 are 114 wide and rows 5–8 are 156 wide, so SelectBox = 6 gives
            ' X+124 to X+280, Y+222 to Y+236.
            If SelectBox = 0 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 82, GUI(1).Y + 82 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 82, GUI(1).Y + 82 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
            If SelectBox = 1 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 104, GUI(1).Y + 104 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 104, GUI(1).Y + 104 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
            If SelectBox = 2 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 125, GUI(1).Y + 125 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 125, GUI(1).Y + 125 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
            If SelectBox = 3 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 153, GUI(1).Y + 153 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 153, GUI(1).Y + 153 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
            If SelectBox = 4 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 174, GUI(1).Y + 174 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 114, GUI(1).Y + 174, GUI(1).Y + 174 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
            If SelectBox = 5 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 156, GUI(1).Y + 195, GUI(1).Y + 195 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 156, GUI(1).Y + 195, GUI(1).Y + 195 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
            If SelectBox = 6 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 156, GUI(1).Y + 222, GUI(1).Y + 222 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 156, GUI(1).Y + 222, GUI(1).Y + 222 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
            If SelectBox = 7 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 156, GUI(1).Y + 243, GUI(1).Y + 243 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 156, GUI(1).Y + 243, GUI(1).Y + 243 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
            If SelectBox = 8 Then
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 156, GUI(1).Y + 264, GUI(1).Y + 264 + 14, 1.0F, Color.FromArgb(255, 255, 0))
            Else
                Engine.DrawBox(GUI(1).X + 124, GUI(1).X + 124 + 156, GUI(1).Y + 264, GUI(1).Y + 264 + 14, 1.0F, Color.FromArgb(100, 100, 100))
            End If
        End If
    End Sub
End Module
