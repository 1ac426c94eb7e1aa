' Builds the text of a DXF file's HEADER and TABLES sections from a small amount of object state:
' the drawing extents, a line type scale, and 1-based arrays of line type patterns, font names and
' layer properties. The constructor loads defaults (24 line types, layer "0", one font), and the
' Set/Get pairs replace or read those arrays as whole copies. DxfHeader and DxfTables read the
' extent fields at call time, so callers assign the extents first and then call these two for
' output. DxfTables chains the VPORT, LTYPE, STYLE and LAYER writers in that order. Every group
' code and value is appended through Add2Strings together with vbCrLf, laying out DXF's
' alternating code/value lines.
Imports Microsoft.VisualBasic.Compatibility

Friend Class cHeader

    ''' <summary>
    ''' Lower corner of the drawing extents. DxfHeader writes all three coordinates as $EXTMIN, and
    ''' DxfTableVPORT uses x and y for the view centre and view height; z only reaches the header.
    ''' Nothing in the class computes these values, so they stay 0.0 until the caller assigns them.
    ''' With every extent left at zero the header box collapses to the origin and the view height
    ''' written to the VPORT entry is 0.
    ''' </summary>
    Public EXTMIN_x, EXTMIN_y, EXTMIN_z As Double
    ''' <summary>
    ''' Upper corner of the extents, paired with the EXTMIN fields and read by the same two methods.
    ''' The centre formula min + (max - min) / 2 equals (min + max) / 2, so the view centre comes
    ''' out the same even if a caller swaps the two corners. The view height only looks at
    ''' magnitudes, so it too is unaffected by such a swap. Only the header values, written under
    ''' $EXTMIN and $EXTMAX, would follow a swap.
    ''' </summary>
    Public EXTMAX_x, EXTMAX_y, EXTMAX_z As Double

    ' Line type scale written in the header
    Public LineTypeScale As Double

    ' Line types definitions, font names, layer names and
    ' layer properties
    Private sLineTypes() As String
    ''' <summary>
    ''' Font names, one per STYLE entry. The entry at index i is written under the style name FONT
    ''' followed by i, so a font's position in this array decides its style name. An empty string at
    ''' some index produces no entry but still uses up that index number.
    ''' </summary>
    Private sFonts() As String
    ''' <summary>
    ''' Layer names. Index i here pairs with index i in iLayerFlags, iLayerColorIndex and
    ''' sLayerLineTypeName. DxfLayers walks the bounds of this array alone, so the three companion
    ''' arrays need at least as many elements for every named layer to receive all of its values.
    ''' </summary>
    Private sLayers() As String
    ''' <summary>
    ''' Per-layer flag value, written under group code 70 of the layer entry after VB6.Format and a
    ''' three-space prefix.
    ''' </summary>
    Private iLayerFlags() As Short
    ''' <summary>
    ''' Per-layer colour index, written unpadded under group code 62. The constructor's default
    ''' layer uses 255.
    ''' </summary>
    Private iLayerColorIndex() As Short
    ''' <summary>
    ''' Line type name per layer, written under group code 6. DxfLayers replaces an empty entry with
    ''' CONTINUOUS and stores that replacement back into this array, so a later GetLayers call
    ''' returns CONTINUOUS for it.
    ''' </summary>
    Private sLayerLineTypeName() As String


    ''' <summary>
    ''' Returns the complete HEADER section as one string, from the opening 0/SECTION pair to
    ''' 0/ENDSEC. Only the six extent fields and LineTypeScale vary between calls; every other
    ''' header value is a text literal. The method also has a side effect on the object: a
    ''' LineTypeScale at or below zero is reset to 1.0 before it is written.
    ''' </summary>
    Public Function DxfHeader() As String
        ' Insert the complete header section to the selected
        ' DXF file
        Dim Stringa As String = ""

        ' Every section opens with code 0 and SECTION, then code 2 with the section name. Group
        ' codes are integers, so the right-aligned forms such as "  0" and " 70" parse to the same
        ' values as unpadded ones.
        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("SECTION", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("HEADER", vbCrLf)

        ' Each header variable is a code 9 line naming it, followed by one or more code/value
        ' pairs. The group code decides the value type: codes 1, 2, 3, 6, 7 and 8 carry text,
        ' 10/20/30 the x/y/z of a point, 40 and 50 a real, and 70 an integer.
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' The version marker is a code 1 string holding the literal AC1009. Readers use this
        ' string to decide how to interpret the rest of the file, so changing it changes how
        ' everything written below it is read.
        Stringa = Stringa & Add2Strings("$ACADVER", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("AC1009", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$ACADMAINTVER", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     6", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' Declares the code page for text values. Layer names, font names and line type names are
        ' appended exactly as given, with no conversion to this code page here.
        Stringa = Stringa & Add2Strings("$DWGCODEPAGE", vbCrLf)
        Stringa = Stringa & Add2Strings("  3", vbCrLf)
        Stringa = Stringa & Add2Strings("ANSI_1252", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' $INSBASE is fixed at the origin as three literal "0.0" coordinates; the insertion base
        ' is not taken from the extents.
        Stringa = Stringa & Add2Strings("$INSBASE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)

        ' $EXTMIN and $EXTMAX are the only point variables built from object state. Each
        ' coordinate goes through modDXF.dFormat, so the number text for the extents is whatever
        ' that function returns. The literal coordinates everywhere else in this header are
        ' already text and bypass it.
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$EXTMIN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings(modDXF.dFormat(EXTMIN_x), vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings(modDXF.dFormat(EXTMIN_y), vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings(modDXF.dFormat(EXTMIN_z), vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$EXTMAX", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings(modDXF.dFormat(EXTMAX_x), vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings(modDXF.dFormat(EXTMAX_y), vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings(modDXF.dFormat(EXTMAX_z), vbCrLf)


        ' Drawing limits are fixed at 0,0 to 12,9 whatever the extents are. The same pair is
        ' repeated for paper space as $PLIMMIN and $PLIMMAX further down, and both limit checks
        ' are written as 0.
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$LIMMIN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$LIMMAX", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("12.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("9.0", vbCrLf)

        ' The code 70 switches from here on are right-aligned text constants such as "     1".
        ' Changing a setting means editing the string itself, because none of them is tied to a
        ' field.
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$ORTHOMODE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$REGENMODE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$FILLMODE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$QTEXTMODE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$MIRRTEXT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' $LTSCALE is the only real-valued variable in this section tied to a public field.
        Stringa = Stringa & Add2Strings("$LTSCALE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        ' Guards against an unset or negative scale. With LineTypeScale at 0 or at -2.5, the field
        ' becomes 1.0 and dFormat receives 1.0; a value such as 0.5 passes through unchanged.
        ' Because the field itself is overwritten, the correction persists for later calls and is
        ' visible to the caller.
        If LineTypeScale <= 0.0# Then LineTypeScale = 1.0#
        Stringa = Stringa & Add2Strings(modDXF.dFormat(LineTypeScale), vbCrLf)

        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$ATTMODE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' The 0.2 text size here is the same value each STYLE entry from DxfFonts writes under
        ' code 42.
        Stringa = Stringa & Add2Strings("$TEXTSIZE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.2", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$TRACEWID", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.05", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' The current text style is named STANDARD. DxfFonts names its styles FONT1, FONT2 and so
        ' on, so no STYLE entry called STANDARD comes from this class.
        Stringa = Stringa & Add2Strings("$TEXTSTYLE", vbCrLf)
        Stringa = Stringa & Add2Strings("  7", vbCrLf)
        Stringa = Stringa & Add2Strings("STANDARD", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' The current layer is named "0", the same name the constructor gives the default layer in
        ' sLayers(1). This line is a literal, so it keeps naming "0" whatever SetLayers later
        ' stores.
        Stringa = Stringa & Add2Strings("$CLAYER", vbCrLf)
        Stringa = Stringa & Add2Strings("  8", vbCrLf)
        Stringa = Stringa & Add2Strings("0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' The current line type is CONTINUOUS, and DxfLineTypes writes CONTINUOUS as the first
        ' LTYPE entry in every case, ahead of its loop.
        Stringa = Stringa & Add2Strings("$CELTYPE", vbCrLf)
        Stringa = Stringa & Add2Strings("  6", vbCrLf)
        Stringa = Stringa & Add2Strings("CONTINUOUS", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' Colour 256 under code 62 is the DXF colour value meaning by-layer. New objects therefore
        ' take their colour from their layer's code 62 value in the LAYER table.
        Stringa = Stringa & Add2Strings("$CECOLOR", vbCrLf)
        Stringa = Stringa & Add2Strings(" 62", vbCrLf)
        Stringa = Stringa & Add2Strings("   256", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CELTSCALE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DISPSILH", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)

        ' The run of $DIM variables that follows is a fixed dimension setup. Every value is a
        ' literal, and none of it reads class state.
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSCALE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("3.229813999999999", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMASZ", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.09", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMEXO", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.03125", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMDLI", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.38", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMRND", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMDLE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMEXE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.05", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTP", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTM", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTXT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMCEN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.09", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTSZ", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTOL", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMLIM", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTIH", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTOH", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSE1", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSE2", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTAD", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMZIN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     8", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' $DIMBLK, and later $DIMBLK1, $DIMBLK2 and $DIMLDRBLK, receive an empty string as their
        ' code 1 value. An empty string is passed to Add2Strings just like any other value.
        Stringa = Stringa & Add2Strings("$DIMBLK", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMASO", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSHO", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMPOST", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMAPOST", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMALT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMALTD", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     2", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMALTF", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("25.4", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMLFAC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTOFL", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTVP", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTIX", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSOXD", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSAH", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMBLK1", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMBLK2", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)

        ' The dimension style is named STANDARD, and its text style under $DIMTXSTY is also
        ' STANDARD.
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSTYLE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("STANDARD", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMCLRD", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     5", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMCLRE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     5", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMCLRT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     7", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTFAC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMGAP", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.09", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMJUST", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSD1", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMSD2", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTOLJ", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTZIN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMALTZ", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMALTTZ", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMUPT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMDEC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     3", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTDEC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     4", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMALTU", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     2", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMALTTD", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     2", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTXSTY", vbCrLf)
        Stringa = Stringa & Add2Strings("  7", vbCrLf)
        Stringa = Stringa & Add2Strings("STANDARD", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMAUNIT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMADEC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMALTRND", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMAZIN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMDSEP", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("    46", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMATFIT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     3", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMFRAC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMLDRBLK", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMLUNIT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     2", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMLWD", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("    -2", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMLWE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("    -2", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$DIMTMOVE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)

        ' Unit and precision settings for lengths and angles are constants; they do not change how
        ' modDXF.dFormat writes the extents or line type lengths.
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$LUNITS", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     2", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$LUPREC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     4", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SKETCHINC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$FILLETRAD", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)

        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$AUNITS", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$AUPREC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)


        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$MENU", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings(".", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$ELEVATION", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PELEVATION", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$THICKNESS", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$LIMCHECK", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CHAMFERA", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CHAMFERB", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CHAMFERC", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CHAMFERD", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SKPOLY", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' $TDCREATE, $TDUCREATE, $TDUPDATE, $TDUUPDATE and the two timer values are literals, not
        ' read from the clock. Every file this method builds therefore carries the same values.
        Stringa = Stringa & Add2Strings("$TDCREATE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("2452514.408270833", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$TDUCREATE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("2452514.574937500", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$TDUPDATE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("2452514.408283680", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$TDUUPDATE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("2452514.574950347", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$TDINDWG", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0000130208", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$TDUSRTIMER", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0000130208", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USRTIMER", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)

        ' Angle base and direction, point display and polyline width are fixed. The SPL and SURF
        ' settings below are constant integers as well.
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$ANGBASE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 50", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$ANGDIR", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PDMODE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PDSIZE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PLINEWID", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SPLFRAME", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SPLINETYPE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     6", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SPLINESEGS", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     8", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SURFTAB1", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     6", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SURFTAB2", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     6", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SURFTYPE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     6", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SURFU", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     6", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SURFV", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     6", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' The user coordinate system is written as the identity frame: origin 0,0,0, x axis 1,0,0
        ' and y axis 0,1,0. The six orthographic origins all sit at the origin and the names are
        ' empty. The $PUCS run further down repeats the same values for paper space.
        Stringa = Stringa & Add2Strings("$UCSBASE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSNAME", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORG", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSXDIR", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSYDIR", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORTHOREF", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORTHOVIEW", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORGTOP", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORGBOTTOM", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORGLEFT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORGRIGHT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORGFRONT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UCSORGBACK", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSBASE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSNAME", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORG", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSXDIR", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSYDIR", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORTHOREF", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORTHOVIEW", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORGTOP", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORGBOTTOM", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORGLEFT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORGRIGHT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORGFRONT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PUCSORGBACK", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' The user variables $USERI1 to $USERI5 are written as integer 0 under code 70. $USERR1 to
        ' $USERR5 are written as real 0.0 under code 40.
        Stringa = Stringa & Add2Strings("$USERI1", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERI2", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERI3", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERI4", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERI5", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERR1", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERR2", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERR3", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERR4", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$USERR5", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$WORLDVIEW", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SHADEDGE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     3", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$SHADEDIF", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("    70", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$TILEMODE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$MAXACTVP", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("    64", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PINSBASE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PLIMCHECK", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' $PEXTMIN is written as +1E+20 on every axis and $PEXTMAX as -1E+20, so the paper-space
        ' minimum lies above its maximum. These are constants and do not depend on the EXTMIN and
        ' EXTMAX fields.
        Stringa = Stringa & Add2Strings("$PEXTMIN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("1.000000000000000E+20", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("1.000000000000000E+20", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("1.000000000000000E+20", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PEXTMAX", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("-1.000000000000000E+20", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("-1.000000000000000E+20", vbCrLf)
        Stringa = Stringa & Add2Strings(" 30", vbCrLf)
        Stringa = Stringa & Add2Strings("-1.000000000000000E+20", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PLIMMIN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PLIMMAX", vbCrLf)
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("12.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("9.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$UNITMODE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$VISRETAIN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PLINEGEN", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PSLTSCALE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$TREEDEPTH", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("  3020", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CMLSTYLE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("STANDARD", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CMLJUST", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CMLSCALE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PROXYGRAPHICS", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$MEASUREMENT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        ' From $CELWEIGHT on, several variables use group codes 370, 280, 290 and 380 instead of
        ' 70. The code line decides how a reader types the value that follows, so when editing,
        ' keep each value together with its own code.
        Stringa = Stringa & Add2Strings("$CELWEIGHT", vbCrLf)
        Stringa = Stringa & Add2Strings("370", vbCrLf)
        Stringa = Stringa & Add2Strings("    -1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$ENDCAPS", vbCrLf)
        Stringa = Stringa & Add2Strings("280", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$JOINSTYLE", vbCrLf)
        Stringa = Stringa & Add2Strings("280", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$LWDISPLAY", vbCrLf)
        Stringa = Stringa & Add2Strings("290", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$INSUNITS", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$HYPERLINKBASE", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$STYLESHEET", vbCrLf)
        Stringa = Stringa & Add2Strings("  1", vbCrLf)
        Stringa = Stringa & Add2Strings("", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$XEDIT", vbCrLf)
        Stringa = Stringa & Add2Strings("290", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$CEPSNTYPE", vbCrLf)
        Stringa = Stringa & Add2Strings("380", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PSTYLEMODE", vbCrLf)
        Stringa = Stringa & Add2Strings("290", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$EXTNAMES", vbCrLf)
        Stringa = Stringa & Add2Strings("290", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$PSVPSCALE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings("  9", vbCrLf)
        Stringa = Stringa & Add2Strings("$OLESTARTUP", vbCrLf)
        Stringa = Stringa & Add2Strings("290", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)

        ' Closes the header with 0/ENDSEC. DxfTables opens its own SECTION, so the two strings can
        ' be concatenated as they are.
        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("ENDSEC", vbCrLf)

        ' The built text is handed to the function result before the local is cleared. VB strings
        ' are immutable, so clearing Stringa leaves the returned value intact.
        DxfHeader = Stringa
        Stringa = ""
    End Function

    ''' <summary>
    ''' Builds the TABLES section by wrapping four table strings in SECTION and ENDSEC. The order is
    ''' fixed: VPORT, LTYPE, STYLE, LAYER. That way the line type names layers cite under code 6 are
    ''' already defined when the LAYER table is read. The VPORT part reads the extents, and
    ''' DxfLayers may fill empty layer line type names as a side effect of this call.
    ''' </summary>
    Public Function DxfTables() As String
        ' Create the TABLE section of the DXF header
        Dim Stringa As String = ""

        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("SECTION", vbCrLf)
        ' This section's code 2 is written unpadded as "2"; as an integer group code it reads the
        ' same as the padded "  2" used elsewhere.
        Stringa = Stringa & Add2Strings("2", vbCrLf)
        Stringa = Stringa & Add2Strings("TABLES", vbCrLf)

        ' The VPORT table comes first and is the only table here that depends on the extent
        ' fields.
        Stringa = Stringa & DxfTableVPORT()

        ' add LineTypes definition
        Stringa = Stringa & DxfLineTypes()

        ' add Fonts definition
        Stringa = Stringa & DxfFonts()

        ' add Layers definition
        Stringa = Stringa & DxfLayers()


        ' ENDSEC closes the TABLES section; the four sub-functions each end their own table with
        ' ENDTAB.
        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("ENDSEC", vbCrLf)

        DxfTables = Stringa
        Stringa = ""
    End Function
    ''' <summary>
    ''' Writes a VPORT table with a single entry named *Active. Its view centre (codes 12/22) and
    ''' view height (code 40) come from the extents, and every other value is a constant. The extent
    ''' fields must hold the final drawing bounds before this runs, since they are read only at call
    ''' time.
    ''' </summary>
    Public Function DxfTableVPORT() As String
        ' Insert the DXF string for the active ViewPort region
        ' of the drawing. This region defines the starting view
        ' of the CAD program once the DXF file is opened: it is
        ' centered on the drawing extents.

        Dim Stringa As String = ""
        ' Running maximum of the absolute x and y extent values. It starts at zero, so extents
        ' that are all zero produce a view height of 0.
        Dim dTemp As Double

        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("TABLE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("VPORT", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     2", vbCrLf)
        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("VPORT", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("*Active", vbCrLf)

        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        ' Codes 10/20 and 11/21 give the viewport's corners in normalised window terms, 0,0 to
        ' 1,1, so the viewport fills the whole window.
        Stringa = Stringa & Add2Strings(" 10", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 20", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 11", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 21", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 12", vbCrLf)
        ' The centre is the midpoint of each axis, computed as the minimum plus half the span.
        ' With EXTMIN_x = -10 and EXTMAX_x = 30 this is -10 + 40 / 2 = 10. With EXTMIN_y = -5 and
        ' EXTMAX_y = 20 it is -5 + 25 / 2 = 7.5. The z extents play no part.
        Stringa = Stringa & Add2Strings(modDXF.dFormat(EXTMIN_x + (EXTMAX_x - EXTMIN_x) / 2), vbCrLf)
        Stringa = Stringa & Add2Strings(" 22", vbCrLf)
        Stringa = Stringa & Add2Strings(modDXF.dFormat(EXTMIN_y + (EXTMAX_y - EXTMIN_y) / 2), vbCrLf)

        ' Snap base 13/23 at the origin, snap spacing 14/24 and grid spacing 15/25 are fixed. The
        ' view direction 16/26/36 is 0,0,1, looking straight down the z axis, with target 17/27/37
        ' at the origin.
        Stringa = Stringa & Add2Strings(" 13", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 23", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 14", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 24", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 15", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 25", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 16", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 26", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 36", vbCrLf)
        Stringa = Stringa & Add2Strings("1.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 17", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 27", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 37", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)

        ' View height: the largest absolute extent coordinate
        Stringa = Stringa & Add2Strings(" 40", vbCrLf)
        ' Only x and y are checked, and the height is the largest magnitude among them rather than
        ' a span. For EXTMIN (-10, -5) and EXTMAX (30, 20) the candidates are 30, 20, 10 and 5, so
        ' 30 is written, while the y span is 25. For x from 1000 to 1010 the written height is
        ' 1010, while that span is 10.
        dTemp = 0.0#
        If System.Math.Abs(EXTMAX_x) > dTemp Then dTemp = System.Math.Abs(EXTMAX_x)
        If System.Math.Abs(EXTMAX_y) > dTemp Then dTemp = System.Math.Abs(EXTMAX_y)
        If System.Math.Abs(EXTMIN_x) > dTemp Then dTemp = System.Math.Abs(EXTMIN_x)
        If System.Math.Abs(EXTMIN_y) > dTemp Then dTemp = System.Math.Abs(EXTMIN_y)
        Stringa = Stringa & Add2Strings(modDXF.dFormat(dTemp), vbCrLf)

        ' Code 41 is the view aspect ratio, fixed at 2.0 whatever shape the extents have.
        Stringa = Stringa & Add2Strings(" 41", vbCrLf)
        Stringa = Stringa & Add2Strings("2.0", vbCrLf)

        Stringa = Stringa & Add2Strings(" 42", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 43", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 44", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 50", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 51", vbCrLf)
        Stringa = Stringa & Add2Strings("0.0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 71", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 72", vbCrLf)
        Stringa = Stringa & Add2Strings("  1000", vbCrLf)
        Stringa = Stringa & Add2Strings(" 73", vbCrLf)
        Stringa = Stringa & Add2Strings("     1", vbCrLf)
        Stringa = Stringa & Add2Strings(" 74", vbCrLf)
        Stringa = Stringa & Add2Strings("     2", vbCrLf)
        Stringa = Stringa & Add2Strings(" 75", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 76", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 77", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)
        Stringa = Stringa & Add2Strings(" 78", vbCrLf)
        Stringa = Stringa & Add2Strings("     0", vbCrLf)

        ' ENDTAB closes the VPORT table, which holds only the *Active entry.
        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("ENDTAB", vbCrLf)

        DxfTableVPORT = Stringa
        Stringa = ""
    End Function

    ''' <summary>
    ''' Loads the 24 default patterns into sLineTypes(1..24). Each is a comma-separated string: a
    ''' name, then pattern lengths in which a positive number is a dash, a negative one a gap and 0
    ''' a dot. DxfLineTypes splits these strings again at output time, so this text format is the
    ''' contract between InitLineType, SetLineTypes and the LTYPE writer.
    ''' </summary>
    Public Sub InitLineType()
        ' Default line types (name followed by the pattern lengths)
        Dim LineTypeNumber As Integer

        ' ReDim to 24 gives indices 0 to 24. Slot 0 stays empty and is never read, because
        ' DxfLineTypes loops from 1. ReDim without Preserve discards earlier contents, so every
        ' entry must be assigned after it.
        LineTypeNumber = 24
        ReDim sLineTypes(LineTypeNumber)

        ' In most families the base, "2" and "X2" variants scale the same pattern by 1, 0.5 and 2.
        ' For example, BORDER's 0.5/-0.25 becomes 0.25/-0.125 and 1/-0.5.
        sLineTypes(1) = "BORDER, 0.5, -0.25, 0.5, -0.25, 0, -0.25"
        sLineTypes(2) = "BORDER2, 0.25, -0.125, 0.25, -0.125, 0, -0.125"
        sLineTypes(3) = "BORDERX2, 1, -0.5, 1, -0.5, 0, -0.5"
        sLineTypes(4) = "CENTER, 1.25, -0.25, 0.25, -0.25"
        sLineTypes(5) = "CENTER2, 0.75, -0.125, 0.125, -0.125"
        sLineTypes(6) = "CENTERX2, 2.5, -0.5, 0.5, -0.5"
        sLineTypes(7) = "DASHDOT, 0.5, -0.25, 0, -0.25"
        sLineTypes(8) = "DASHDOT2, 0.25, -0.125, 0, -0.125"
        sLineTypes(9) = "DASHDOTX2, 1, -0.5, 0, -0.5"
        sLineTypes(10) = "DASHED, 0.5, -0.25"
        sLineTypes(11) = "DASHED2, 0.25, -0.125"
        sLineTypes(12) = "DASHEDX2, 1, -0.5"
        sLineTypes(13) = "DIVIDE, 0.5, -0.25, 0, -0.25, 0, -0.25"
        sLineTypes(14) = "DIVIDE2, 0.25, -0.125, 0, -0.125, 0, -0.125"
        sLineTypes(15) = "DIVIDEX2, 1, -0.5, 0, -0.5, 0, -0.5"
        sLineTypes(16) = "DOT, 0, -0.25"
        sLineTypes(17) = "DOT2, 0, -0.125"
        sLineTypes(18) = "DOTX2, 0, -0.5"
        sLineTypes(19) = "HIDDEN, 0.25, -0.125"
        sLineTypes(20) = "HIDDEN2, 0.125, -0.0625"
        sLineTypes(21) = "HIDDENX2, 0.5, -0.25"
        sLineTypes(22) = "PHANTOM, 1.25, -0.25, 0.25, -0.25, 0.25, -0.25"
        sLineTypes(23) = "PHANTOM2, 0.625, -0.125, 0.125, -0.125, 0.125, -0.125"
        sLineTypes(24) = "PHANTOMX2, 2.5, -0.5, 0.5, -0.5, 0.5, -0.5"

    End Sub

    ''' <summary>
    ''' Builds the LTYPE table: a fixed CONTINUOUS entry first, then one entry for each sLineTypes
    ''' element from index 1 that splits into a name plus at least one length. Each entry carries
    ''' code 73 with the number of elements, code 40 with the total pattern length, and one code 49
    ''' line per element in order. If UBound fails on a missing array, Tipo stays 0 and only
    ''' CONTINUOUS is written.
    ''' </summary>
    Public Function DxfLineTypes() As String
        ' Insert the DXF string for the LTYPE section of
        ' the DXF file
        Dim Stringa As String
        Dim Tipo As Integer
        Dim Numero As Integer
        ' Filled by GetToken. The code reads the name from Vettore(1) and the lengths from
        ' Vettore(2) onward, so it relies on tokens being stored from index 1.
        Dim Vettore() As String
        Dim Separa As String
        Dim Parte As Integer
        Dim Indice As Integer
        Dim Valore As Double

        Stringa = ""
        ' With Resume Next, any run-time error skips only the failing statement, and the method
        ' goes on to build the rest of the table instead of raising.
        On Error Resume Next

        Tipo = UBound(sLineTypes)

        ' The comma separator matches InitLineType's format. Val reads numbers with a period as
        ' the decimal point whatever the locale, so lengths such as 0.125 never clash with the
        ' separator.
        Separa = ","

        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("TABLE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("LTYPE", vbCrLf)
        ' The table's code 70 count is the literal 25, which equals CONTINUOUS plus the 24
        ' defaults. It is not recomputed from sLineTypes when SetLineTypes changes the list.
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("    25", vbCrLf)
        ' CONTINUOUS is written before the loop in every case, so layers and $CELTYPE can name it
        ' even when sLineTypes is empty. Its element count and total length are both 0 because it
        ' has no dash elements.
        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("LTYPE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("CONTINUOUS", vbCrLf)
        Stringa = Stringa & Add2Strings("  70", vbCrLf)
        Stringa = Stringa & Add2Strings("    0", vbCrLf)
        Stringa = Stringa & Add2Strings("  3", vbCrLf)
        Stringa = Stringa & Add2Strings("Solid line", vbCrLf)
        Stringa = Stringa & Add2Strings("  72", vbCrLf)
        Stringa = Stringa & Add2Strings("    65", vbCrLf)
        Stringa = Stringa & Add2Strings("  73", vbCrLf)
        Stringa = Stringa & Add2Strings("    0", vbCrLf)
        Stringa = Stringa & Add2Strings("  40", vbCrLf)
        Stringa = Stringa & Add2Strings(" 0.0", vbCrLf)

        For Numero = 1 To Tipo
            ' GetToken splits the entry at commas, and the code treats its return value as the
            ' token count. Parte > 1 means a name plus at least one length. Any entry for which
            ' GetToken reports one token or fewer produces no LTYPE entry.
            Parte = GetToken(sLineTypes(Numero), Vettore, Separa)
            If Parte > 1 Then
                Stringa = Stringa & Add2Strings("  0", vbCrLf)
                Stringa = Stringa & Add2Strings("LTYPE", vbCrLf)
                Stringa = Stringa & Add2Strings("  2", vbCrLf)
                ' Trim strips any spaces around the name, since the format allows a space after
                ' each comma.
                Stringa = Stringa & Add2Strings(Trim(Vettore(1)), vbCrLf)
                Stringa = Stringa & Add2Strings("  70", vbCrLf)
                Stringa = Stringa & Add2Strings("     0", vbCrLf)
                Stringa = Stringa & Add2Strings("  3", vbCrLf)
                ' Generated entries get an empty description under code 3, unlike CONTINUOUS,
                ' which carries "Solid line".
                Stringa = Stringa & Add2Strings("", vbCrLf)
                Stringa = Stringa & Add2Strings("  72", vbCrLf)
                Stringa = Stringa & Add2Strings("     65", vbCrLf)
                Stringa = Stringa & Add2Strings("  73", vbCrLf)
                ' The element count is the token count minus the name. "CENTER, 1.25, -0.25, 0.25,
                ' -0.25" has five tokens, so code 73 gets 4.
                Stringa = Stringa & Add2Strings("     " & VB6.Format(Parte - 1), vbCrLf)
                ' The total pattern length sums absolute values, so gaps count positively. For
                ' CENTER this is 1.25 + 0.25 + 0.25 + 0.25 = 2.0; for DOT it is 0 + 0.25 = 0.25.
                ' Val returns 0 for a token without a leading number, so such a token adds
                ' nothing.
                Valore = 0.0#
                For Indice = 1 To Parte - 1
                    Valore = Valore + Math.Abs(Val(Trim(Vettore(Indice + 1))))
                Next Indice
                Stringa = Stringa & Add2Strings("  40", vbCrLf)
                Stringa = Stringa & Add2Strings(modDXF.dFormat(Valore), vbCrLf)
                ' The elements are written with their signs kept and in their original order, one
                ' code 49 line each, so readers can tell dashes, gaps and dots apart.
                For Indice = 1 To Parte - 1
                    Stringa = Stringa & Add2Strings("  49", vbCrLf)
                    Stringa = Stringa & Add2Strings(modDXF.dFormat(Val(Trim(Vettore(Indice + 1)))), vbCrLf)
                Next Indice
            End If
        Next Numero
        ' ENDTAB closes the LTYPE table after the last pattern entry.
        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("ENDTAB", vbCrLf)

        DxfLineTypes = Stringa
        Stringa = ""
    End Function

    ''' <summary>
    ''' Replaces the whole pattern list with a copy of the caller's array made by VB6.CopyArray, so
    ''' later edits to the caller's array do not reach sLineTypes. Entries must follow
    ''' InitLineType's "NAME, len, len, ..." format and start at index 1, because index 0 is never
    ''' written out. Returns True whenever it reaches its end.
    ''' </summary>
    Public Function SetLineTypes(ByRef LineTypes() As String) As Boolean
        ' Define the line types vector
        sLineTypes = VB6.CopyArray(LineTypes)
        SetLineTypes = True
    End Function

    ''' <summary>
    ''' Hands back a copy of the pattern list and returns its upper bound. That bound equals the
    ''' entry count when index 0 is the unused slot, for example 24 after construction. If
    ''' sLineTypes has been erased, UBound raises an error that Resume Next swallows, and the
    ''' function returns 0.
    ''' </summary>
    Public Function GetLineTypes(ByRef LineTypes() As String) As Integer
        ' Get the line types vector
        On Error Resume Next
        LineTypes = VB6.CopyArray(sLineTypes)
        GetLineTypes = UBound(sLineTypes)
    End Function

    ''' <summary>
    ''' Builds the STYLE table with one entry for each non-empty sFonts element from index 1. Each
    ''' style is named FONT plus its index. Every entry fixes height 0 (code 40), width factor 1
    ''' (41), oblique angle 0 (50), generation flags 0 (71) and last height 0.2 (42), and carries
    ''' the font name under code 3. The table's code 70 count is the literal 2.
    ''' </summary>
    Public Function DxfFonts() As String
        ' Insert the DXF string for the STYLE section of the
        ' the DXF file
        Dim Stringa As String = ""
        Dim i As Integer
        Dim Tipo As Integer
        On Error Resume Next

        ' UBound on an erased array fails, and Resume Next leaves Tipo at 0, so the table is
        ' written with no entries.
        Tipo = UBound(sFonts)
        Stringa = ""
        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("TABLE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("STYLE", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("    2", vbCrLf)
        For i = 1 To Tipo
            ' one STYLE entry for each defined font
            If sFonts(i) <> "" Then
                Stringa = Stringa & Add2Strings("  0", vbCrLf)
                Stringa = Stringa & Add2Strings("STYLE", vbCrLf)
                Stringa = Stringa & Add2Strings("  2", vbCrLf)
                ' Style names follow array position, not the font. With entries 1 and 3 non-empty
                ' and entry 2 empty, the output holds FONT1 and FONT3 and no FONT2, because the
                ' empty slot is skipped but still counted.
                Stringa = Stringa & Add2Strings("FONT" & VB6.Format(i), vbCrLf)
                Stringa = Stringa & Add2Strings("  70", vbCrLf)
                Stringa = Stringa & Add2Strings("    64", vbCrLf)
                Stringa = Stringa & Add2Strings("  40", vbCrLf)
                ' A fixed height of 0.0 leaves the text height to each text entity. The
                ' last-height value 0.2 under code 42 matches $TEXTSIZE in the header.
                Stringa = Stringa & Add2Strings(" 0.0", vbCrLf)
                Stringa = Stringa & Add2Strings("  41", vbCrLf)
                Stringa = Stringa & Add2Strings(" 1.0", vbCrLf)
                Stringa = Stringa & Add2Strings("  50", vbCrLf)
                Stringa = Stringa & Add2Strings(" 0.0", vbCrLf)
                Stringa = Stringa & Add2Strings("  71", vbCrLf)
                Stringa = Stringa & Add2Strings("    0", vbCrLf)
                Stringa = Stringa & Add2Strings("  42", vbCrLf)
                Stringa = Stringa & Add2Strings(" 0.2", vbCrLf)
                Stringa = Stringa & Add2Strings("  3", vbCrLf)
                ' The font name is written exactly as stored, with no extension or path added.
                Stringa = Stringa & Add2Strings(sFonts(i), vbCrLf)
                Stringa = Stringa & Add2Strings("  4", vbCrLf)
                ' Code 4 is followed by vbCrLf appended on its own rather than an Add2Strings
                ' call, so its value is empty.
                Stringa = Stringa & vbCrLf
            End If
        Next i

        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("ENDTAB", vbCrLf)

        DxfFonts = Stringa
        Stringa = ""
    End Function

    ''' <summary>
    ''' Stores a copy of the caller's font list. Fonts must start at index 1, and each non-empty
    ''' entry at index i becomes style FONTi in DxfFonts. Returns True whenever it reaches its end.
    ''' </summary>
    Public Function SetFonts(ByRef Fonts() As String) As Boolean
        ' Define Fonts vector used for define a TEXT
        sFonts = VB6.CopyArray(Fonts)
        SetFonts = True
    End Function

    ''' <summary>
    ''' Returns a copy of the font list and its upper bound, 1 after construction. If sFonts has
    ''' been erased, Resume Next turns the failing UBound into a return of 0.
    ''' </summary>
    Public Function GetFonts(ByRef Fonts() As String) As Integer
        ' Get the STYLE VECTOR named Fonts()
        On Error Resume Next
        Fonts = VB6.CopyArray(sFonts)
        GetFonts = UBound(sFonts)
    End Function

    ''' <summary>
    ''' Builds the LAYER table with one entry for each non-empty name in sLayers from index 1.
    ''' Flags, colour and line type are read from the same index of the three companion arrays. The
    ''' table's code 70 header count is the literal 0. Run-time errors skip single statements under
    ''' Resume Next instead of stopping the table.
    ''' </summary>
    Public Function DxfLayers() As String
        ' Insert the DXF string for the LAYER section of
        ' the DXF file
        Dim Stringa As String = ""
        Dim i As Integer
        Dim Tipo As Integer
        On Error Resume Next

        ' The loop bound comes from sLayers alone, so the companion arrays need to reach at least
        ' this index.
        Tipo = UBound(sLayers)

        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("TABLE", vbCrLf)
        Stringa = Stringa & Add2Strings("  2", vbCrLf)
        Stringa = Stringa & Add2Strings("LAYER", vbCrLf)
        Stringa = Stringa & Add2Strings(" 70", vbCrLf)
        Stringa = Stringa & Add2Strings("    0", vbCrLf)
        For i = 1 To Tipo
            ' one LAYER entry for each defined layer
            If sLayers(i) <> "" Then
                Stringa = Stringa & Add2Strings("  0", vbCrLf)
                Stringa = Stringa & Add2Strings("LAYER", vbCrLf)
                Stringa = Stringa & Add2Strings("  2", vbCrLf)
                ' The name is written as stored. Names are not compared with each other here, so a
                ' duplicate name produces a second entry with that name.
                Stringa = Stringa & Add2Strings(sLayers(i), vbCrLf)
                Stringa = Stringa & Add2Strings("  70", vbCrLf)
                ' VB6.Format turns the Short into its plain digits, so flags 0 give the value line
                ' "   0", and a negative value keeps its sign.
                Stringa = Stringa & Add2Strings("   " & VB6.Format(iLayerFlags(i)), vbCrLf)
                Stringa = Stringa & Add2Strings("  62", vbCrLf)
                ' The colour index is written unpadded and with its sign as stored. In DXF a
                ' negative layer colour marks the layer as off.
                Stringa = Stringa & Add2Strings(VB6.Format(iLayerColorIndex(i)), vbCrLf)
                Stringa = Stringa & Add2Strings("  6", vbCrLf)
                ' An empty line type name is written as CONTINUOUS, and the array slot is updated
                ' too. A layer given "" by SetLayers therefore reports CONTINUOUS from GetLayers
                ' after the next DxfLayers or DxfTables call. CONTINUOUS is always present in the
                ' LTYPE table.
                If sLayerLineTypeName(i) = "" Then sLayerLineTypeName(i) = "CONTINUOUS"
                Stringa = Stringa & Add2Strings(sLayerLineTypeName(i), vbCrLf)
            End If
        Next i

        Stringa = Stringa & Add2Strings("  0", vbCrLf)
        Stringa = Stringa & Add2Strings("ENDTAB", vbCrLf)

        DxfLayers = Stringa
        Stringa = ""
    End Function

    ''' <summary>
    ''' Stores copies of the four parallel layer arrays. Nothing checks their lengths or contents,
    ''' so the caller must keep index i aligned across all four and fill from index 1 upward.
    ''' Returns True whenever it reaches its end.
    ''' </summary>
    Public Function SetLayers(ByRef LayerNames() As String, ByRef LayerFlags() As Short, ByRef LayerColorIndex() As Short, ByRef LayerLineTypeName() As String) As Boolean
        ' Define the layers in your DXF file
        sLayers = VB6.CopyArray(LayerNames)
        iLayerFlags = VB6.CopyArray(LayerFlags)
        iLayerColorIndex = VB6.CopyArray(LayerColorIndex)
        sLayerLineTypeName = VB6.CopyArray(LayerLineTypeName)
        SetLayers = True
    End Function

    ''' <summary>
    ''' Returns copies of the four layer arrays and the upper bound of the name array, 1 after
    ''' construction. If sLayers is missing, UBound's error is swallowed and the result is 0.
    ''' </summary>
    Public Function GetLayers(ByRef LayerNames() As String, ByRef LayerFlags() As Short, ByRef LayerColorIndex() As Short, ByRef LayerLineTypeName() As String) As Integer
        ' Get the LAYERS used in the DXF file
        On Error Resume Next
        LayerNames = VB6.CopyArray(sLayers)
        LayerFlags = VB6.CopyArray(iLayerFlags)
        LayerColorIndex = VB6.CopyArray(iLayerColorIndex)
        LayerLineTypeName = VB6.CopyArray(sLayerLineTypeName)
        GetLayers = UBound(sLayers)
    End Function


    ''' <summary>
    ''' Sets the defaults the table writers fall back on: scale 1.0, the 24 line types, a single
    ''' layer "0" with flags 0, colour 255 and CONTINUOUS, and a single font "Arial" at index 1.
    ''' Index 0 of each ReDim'd array is left empty, matching the 1-based loops. The extent fields
    ''' are not touched and stay 0.0.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        ' default value for line type scale
        LineTypeScale = 1.0#

        ' InitLineType fills sLineTypes here, so the LTYPE table has its 24 default patterns even
        ' if SetLineTypes is never called.
        InitLineType()

        ' default layer "0"
        ReDim sLayers(1)
        ' ReDim (1) gives indices 0 and 1 for each layer array, so only index 1 holds a layer, and
        ' all four arrays share the same bound.
        ReDim iLayerFlags(1)
        ReDim iLayerColorIndex(1)
        ReDim sLayerLineTypeName(1)

        sLayers(1) = "0"
        iLayerFlags(1) = 0
        iLayerColorIndex(1) = 255
        sLayerLineTypeName(1) = "CONTINUOUS"

        ' default font
        ReDim sFonts(1)
        ' The single default font sits at index 1 and becomes style FONT1 in the STYLE table.
        sFonts(1) = "Arial"

    End Sub

    ''' <summary>
    ''' Erases the line type and font arrays. After this, DxfLineTypes writes only CONTINUOUS and
    ''' DxfFonts writes a STYLE table with no entries, both through their error handling. The layer
    ''' arrays are kept.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        Erase sLineTypes
        Erase sFonts

    End Sub
    ''' <summary>
    ''' Runs the base constructor, then Class_Initialize_Renamed, so every new instance starts with
    ''' the default scale, line types, layer and font.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
