''' <summary>
''' Supplies fixed RGB colors to a ToolStripProfessionalRenderer, which reads these overridden
''' properties when it paints menus, tool strips, drop-downs and their buttons. Most overrides
''' return one constant built with Color.FromArgb(r, g, b), which is fully opaque. Four overrides
''' return the base value instead, so those parts keep the default professional table's colors. Many
''' values repeat across related properties, so parts that share a value paint identically.
''' </summary>
Public NotInheritable Class OfficeColorTable
    Inherits System.Windows.Forms.ProfessionalColorTable

    ''' <summary>
    ''' All three checked-button stops are 193, 210, 238, so a checked button gets a flat fill
    ''' rather than a visible gradient. The same triple is used for selected buttons and selected
    ''' menu items, so checked and hovered items look alike.
    ''' </summary>
    Public Overrides ReadOnly Property ButtonCheckedGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonCheckedGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonCheckedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    ''' <summary>
    ''' 49, 106, 197 is shared with MenuItemBorder, CheckPressedBackground and
    ''' CheckSelectedBackground, so pressed button borders and pressed or hovered check boxes use
    ''' one color.
    ''' </summary>
    Public Overrides ReadOnly Property ButtonPressedBorder() As System.Drawing.Color
        Get
            Return Color.FromArgb(49, 106, 197)
        End Get
    End Property

    ''' <summary>
    ''' The three pressed stops are all 152, 181, 226. That gives a flat fill with lower component
    ''' values than the 193, 210, 238 used for checked and selected buttons.
    ''' </summary>
    Public Overrides ReadOnly Property ButtonPressedGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(152, 181, 226)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(152, 181, 226)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonPressedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.FromArgb(152, 181, 226)
        End Get
    End Property

    ''' <summary>
    ''' Returning MyBase keeps the default selected-button border, so changing this line is the way
    ''' to give hovered buttons their own border color.
    ''' </summary>
    Public Overrides ReadOnly Property ButtonSelectedBorder() As System.Drawing.Color
        Get
            Return MyBase.ButtonSelectedBorder
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    Public Overrides ReadOnly Property ButtonSelectedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    ''' <summary>
    ''' This is the only place 225, 230, 232 appears; it fills the background behind a checked
    ''' item's check mark.
    ''' </summary>
    Public Overrides ReadOnly Property CheckBackground() As System.Drawing.Color
        Get
            Return Color.FromArgb(225, 230, 232)
        End Get
    End Property

    Public Overrides ReadOnly Property CheckPressedBackground() As System.Drawing.Color
        Get
            Return Color.FromArgb(49, 106, 197)
        End Get
    End Property

    Public Overrides ReadOnly Property CheckSelectedBackground() As System.Drawing.Color
        Get
            Return Color.FromArgb(49, 106, 197)
        End Get
    End Property

    ''' <summary>
    ''' GripDark and GripLight are drawn together to form the move grip; the light value is 255,
    ''' 255, 255.
    ''' </summary>
    Public Overrides ReadOnly Property GripDark() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 190, 179)
        End Get
    End Property

    Public Overrides ReadOnly Property GripLight() As System.Drawing.Color
        Get
            Return Color.FromArgb(255, 255, 255)
        End Get
    End Property

    ''' <summary>
    ''' The image margin runs from 254, 254, 251 through 236, 231, 224 to 189, 189, 163. The middle
    ''' stop is deliberately not an average of the ends, so the shading is uneven.
    ''' </summary>
    Public Overrides ReadOnly Property ImageMarginGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(254, 254, 251)
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(189, 189, 163)
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginGradientMiddle() As System.Drawing.Color
        Get
            Return Color.FromArgb(236, 231, 224)
        End Get
    End Property

    ''' <summary>
    ''' The revealed-margin stops are a separate set from the plain image margin stops above, so
    ''' changing one set does not change the other.
    ''' </summary>
    Public Overrides ReadOnly Property ImageMarginRevealedGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(247, 246, 239)
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginRevealedGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(230, 227, 210)
        End Get
    End Property

    Public Overrides ReadOnly Property ImageMarginRevealedGradientMiddle() As System.Drawing.Color
        Get
            Return Color.FromArgb(242, 240, 228)
        End Get
    End Property

    ''' <summary>
    ''' The outer border of drop-down menus, 138, 134, 122, is separate from MenuItemBorder, which
    ''' outlines individual highlighted items.
    ''' </summary>
    Public Overrides ReadOnly Property MenuBorder() As System.Drawing.Color
        Get
            Return Color.FromArgb(138, 134, 122)
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemBorder() As System.Drawing.Color
        Get
            Return Color.FromArgb(49, 106, 197)
        End Get
    End Property

    ''' <summary>
    ''' All three pressed menu-item stops defer to the base table, so pressed top-level menu items
    ''' keep the default look while hovered items use 193, 210, 238.
    ''' </summary>
    Public Overrides ReadOnly Property MenuItemPressedGradientBegin() As System.Drawing.Color
        Get
            Return MyBase.MenuItemPressedGradientBegin
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemPressedGradientEnd() As System.Drawing.Color
        Get
            Return MyBase.MenuItemPressedGradientEnd
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemPressedGradientMiddle() As System.Drawing.Color
        Get
            Return MyBase.MenuItemPressedGradientMiddle
        End Get
    End Property

    ''' <summary>
    ''' MenuItemSelected is the solid fill and the two gradient stops below supply the gradient; all
    ''' three are the same, so a hovered item looks the same under either fill.
    ''' </summary>
    Public Overrides ReadOnly Property MenuItemSelected() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemSelectedGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    Public Overrides ReadOnly Property MenuItemSelectedGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(193, 210, 238)
        End Get
    End Property

    ''' <summary>
    ''' MenuStripGradientBegin and End are 229, 229, 215 and 244, 242, 232, the same pair the
    ''' rafting container uses, so the container blends into the menu strip.
    ''' </summary>
    Public Overrides ReadOnly Property MenuStripGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(229, 229, 215)
        End Get
    End Property

    Public Overrides ReadOnly Property MenuStripGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(244, 242, 232)
        End Get
    End Property

    ''' <summary>
    ''' The overflow button uses three stops, 243, 242, 240, then 226, 225, 219, then 146, 146, 118,
    ''' so it darkens toward its end.
    ''' </summary>
    Public Overrides ReadOnly Property OverflowButtonGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(243, 242, 240)
        End Get
    End Property

    Public Overrides ReadOnly Property OverflowButtonGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(146, 146, 118)
        End Get
    End Property

    Public Overrides ReadOnly Property OverflowButtonGradientMiddle() As System.Drawing.Color
        Get
            Return Color.FromArgb(226, 225, 219)
        End Get
    End Property

    Public Overrides ReadOnly Property RaftingContainerGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(229, 229, 215)
        End Get
    End Property

    Public Overrides ReadOnly Property RaftingContainerGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(244, 242, 232)
        End Get
    End Property

    ''' <summary>
    ''' The separator is drawn as a dark and light pair; the light line is 255, 255, 255, matching
    ''' GripLight.
    ''' </summary>
    Public Overrides ReadOnly Property SeparatorDark() As System.Drawing.Color
        Get
            Return Color.FromArgb(197, 194, 184)
        End Get
    End Property

    Public Overrides ReadOnly Property SeparatorLight() As System.Drawing.Color
        Get
            Return Color.FromArgb(255, 255, 255)
        End Get
    End Property

    ''' <summary>
    ''' The border and all three tool strip gradient stops are 248, 248, 248, so the tool strip
    ''' paints flat with no visible edge.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripBorder() As System.Drawing.Color
        Get
            Return Color.FromArgb(248, 248, 248)
        End Get
    End Property

    ''' <summary>
    ''' This is the drop-down background, 252, 252, 249, which sits beside the image margin that
    ''' starts at 254, 254, 251.
    ''' </summary>
    Public Overrides ReadOnly Property ToolStripDropDownBackground() As System.Drawing.Color
        Get
            Return Color.FromArgb(252, 252, 249)
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientBegin() As System.Drawing.Color
        Get
            Return Color.FromArgb(248, 248, 248)
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientEnd() As System.Drawing.Color
        Get
            Return Color.FromArgb(248, 248, 248)
        End Get
    End Property

    Public Overrides ReadOnly Property ToolStripGradientMiddle() As System.Drawing.Color
        Get
            Return Color.FromArgb(248, 248, 248)
        End Get
    End Property
End Class
