' Draws an ordered list of layers onto the picDraw surface, each as a pattern bitmap filled into a
' rectangle whose size comes from its Spessore value. Callers build layers from IEcPattern
' objects: BitmapPattern wraps a supplied bitmap, and DrawedPattern paints one by code. The public
' methods add, insert, move, replace or remove layers, keep a running Spessore sum and invalidate
' picDraw. The Paint handler then runs drawStratigraphy, which scales each layer against the
' larger of that sum and MaxSpessoreTotale and lays the layers out by DrawMode. It calls
' drawPattern, which sets up a TextureBrush for each layer from the pattern's wrap mode.
Imports System.ComponentModel

Public Class ctlEcLayers

  ''' <summary>
  ''' Not read by the drawing code; only disposed in the control's Disposed handler.
  ''' </summary>
  Private mObjMatGraph As New Drawing2D.Matrix


  ''' <summary>
  ''' Left2Right places layers side by side along X, and Top2Bottom stacks them along Y. Overview
  ''' draws every layer into the whole picture box, fitted and centred.
  ''' </summary>
  Public Enum eLayersDrawMode
    Left2Right
    Top2Bottom
    Overview
  End Enum

  ''' <summary>
  ''' drawPattern reads these outside Overview. Stretch draws one uniformly scaled copy. Tile
  ''' repeats the bitmap at native size. TileStretch tiles after scaling to the layer's size across
  ''' the stacking direction. Clamp draws one unscaled copy at the layer's origin.
  ''' </summary>
  Public Enum ePatternWrapMode
    Stretch
    Tile
    TileStretch
    Clamp
  End Enum

  ''' <summary>
  ''' drawPattern divides by Width and Height for Stretch, TileStretch and Overview, so they must be
  ''' non-zero and match the bitmap's pixel size.
  ''' </summary>
  Public Interface IEcPattern
    Property Code As String
    Property Description As String
    Property Bitmap As Bitmap
    Property DrawPatternWrapMode As ePatternWrapMode
    ReadOnly Property Width As Integer
    ReadOnly Property Height As Integer
  End Interface

  ''' <summary>
  ''' Wraps a caller-supplied bitmap; drawPattern does not dispose it, so it stays owned by whoever
  ''' created it.
  ''' </summary>
  Public Class BitmapPattern
    Implements IEcPattern

    Private mstrCode As String
    Private mstrDescription As String
    Private moBitmap As Bitmap = Nothing
    Private mePattWrapDrawMode As ePatternWrapMode

    Public Sub New(vstrCode As String, vstrDescription As String, voBitmap As Bitmap, Optional vePattWrapDrawMode As ePatternWrapMode = ePatternWrapMode.Tile)
      mstrCode = vstrCode
      mstrDescription = vstrDescription
      moBitmap = voBitmap
      mePattWrapDrawMode = vePattWrapDrawMode
    End Sub

    Public Property Code As String Implements IEcPattern.Code
      Get
        Return mstrCode
      End Get
      Set(value As String)
        mstrCode = value
      End Set
    End Property

    Public Property Description As String Implements IEcPattern.Description
      Get
        Return mstrDescription
      End Get
      Set(value As String)
        mstrDescription = value
      End Set
    End Property

    Public Property Bitmap As Bitmap Implements IEcPattern.Bitmap
      Get
        Return moBitmap
      End Get
      Set(value As Bitmap)
        moBitmap = value
      End Set
    End Property

    Public Property DrawPatternWrapMode As ePatternWrapMode Implements IEcPattern.DrawPatternWrapMode
      Get
        Return CType(mePattWrapDrawMode, ePatternWrapMode)
      End Get
      Set(value As ePatternWrapMode)
        mePattWrapDrawMode = value
      End Set
    End Property

    ''' <summary>
    ''' When no bitmap is set the getter falls through and VB returns the Integer default, 0.
    ''' </summary>
    Public ReadOnly Property Width As Integer Implements IEcPattern.Width
      Get
        If moBitmap IsNot Nothing Then
          Return moBitmap.Width
        End If
      End Get
    End Property

    Public ReadOnly Property Height As Integer Implements IEcPattern.Height
      Get
        If moBitmap IsNot Nothing Then
          Return moBitmap.Height
        End If
      End Get
    End Property
  End Class

  ''' <summary>
  ''' Paints its bitmap in code, choosing the drawing and the size by Code; unknown codes get size
  ''' 0.
  ''' </summary>
  Public Class DrawedPattern
    Implements IEcPattern

    Private mePattWrapDrawMode As ePatternWrapMode

    Private mstrCode As String
    Private mstrDescription As String

    Public Sub New(vstrCode As String, vstrDescription As String, Optional vePattWrapDrawMode As ePatternWrapMode = ePatternWrapMode.Tile)
      mstrCode = vstrCode
      mstrDescription = vstrDescription
      mePattWrapDrawMode = vePattWrapDrawMode
    End Sub

    ''' <summary>
    ''' Every read builds a brand new bitmap that the caller owns and must dispose; values assigned
    ''' here are discarded.
    ''' </summary>
    Public Property Bitmap As Bitmap Implements IEcPattern.Bitmap
      Get
        Return buildBitmap()
      End Get
      Set(value As Bitmap)

      End Set
    End Property

    Public Property Code As String Implements IEcPattern.Code
      Get
        Return mstrCode
      End Get
      Set(value As String)
        mstrCode = value
      End Set
    End Property

    Public Property Description As String Implements IEcPattern.Description
      Get
        Return mstrDescription
      End Get
      Set(value As String)
        mstrDescription = value
      End Set
    End Property

    Public Property DrawPatternWrapMode As ePatternWrapMode Implements IEcPattern.DrawPatternWrapMode
      Get
        Return CType(mePattWrapDrawMode, ePatternWrapMode)
      End Get
      Set(value As ePatternWrapMode)
        mePattWrapDrawMode = value
      End Set
    End Property

    ''' <summary>
    ''' For the looped patterns each size is a whole multiple of its loop step (Ed 102 = 6×17, Hd
    ''' 150 = 10×15, Kd 99 = 9×11), so tiled copies line up with the drawn grid; Width below follows
    ''' the same rule.
    ''' </summary>
    Public ReadOnly Property Height As Integer Implements IEcPattern.Height
      Get
        Select Case mstrCode
          Case "Sd", "S5d", "P1d", "O1d"
            Return 36
          Case "Ed"
            Return 102
          Case "Xd", "Vd"
            Return 33
          Case "Kd", "K1d"
            Return 99
          Case "Yd"
            Return 11
          Case "Hd"
            Return 150
          Case "Md"
            Return 16
          Case Else
            Return 0
        End Select
      End Get
    End Property

    Public ReadOnly Property Width As Integer Implements IEcPattern.Width
      Get
        Select Case mstrCode
          Case "Sd", "S5d", "P1d", "O1d"
            Return 36
          Case "Vd", "Xd"
            Return 33
          Case "Kd", "K1d", "Ed"
            Return 99
          Case "Yd"
            Return 11
          Case "Hd"
            Return 140
          Case "Md"
            Return 13
          Case Else
            Return 0
        End Select
      End Get
    End Property

    ''' <summary>
    ''' Builds a 32bpp ARGB bitmap and fills the background before drawing the lines. Loops run up
    ''' to Width or Height inclusive, and strokes past the edge are clipped by the bitmap. For a
    ''' code not listed, Width and Height are 0, and the Bitmap constructor throws ArgumentException
    ''' before any drawing.
    ''' </summary>
    Private Function buildBitmap() As Bitmap
      Dim objBitmap As New Bitmap(Width, Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
      Dim objGraph As Graphics = Graphics.FromImage(objBitmap)

      Select Case mstrCode
        Case "Sd"
          ' mesh
          objGraph.FillRectangle(Brushes.Black, New Rectangle(0, 0, Width, Height))
          ' Two-pixel gray bands every 4 rows: rows 0–1, 4–5 … 32–33. Row 36 lies outside the
          ' 36-row bitmap.
          For intIdx As Integer = 0 To Height Step 4
            objGraph.DrawLine(Pens.Gray, 0, intIdx, Width - 1, intIdx)
            objGraph.DrawLine(Pens.Gray, 0, intIdx + 1, Width - 1, intIdx + 1)
          Next
        Case "S5d"
          ' mesh
          objGraph.FillRectangle(Brushes.Gray, New Rectangle(0, 0, Width, Height))
          For intIdx As Integer = 0 To Height Step 4
            objGraph.DrawLine(Pens.Blue, 0, intIdx, Width - 1, intIdx)
            objGraph.DrawLine(Pens.Blue, 0, intIdx + 1, Width - 1, intIdx + 1)
          Next
        Case "P1d"
          ' vertical selves
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          ' Two-pixel stripes at x 8–9 and 26–27 are 18 apart, and 26 + 18 = 44 = 36 + 8, so
          ' tiling keeps the 18-pixel spacing across copies.
          objGraph.DrawLine(Pens.Black, 8, 0, 8, Height - 1)
          objGraph.DrawLine(Pens.Black, 9, 0, 9, Height - 1)
          objGraph.DrawLine(Pens.Black, 26, 0, 26, Height - 1)
          objGraph.DrawLine(Pens.Black, 27, 0, 27, Height - 1)
        Case "O1d"
          ' horizontal selves
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          ' Same spacing as P1d on the Y axis, giving horizontal stripes every 18 pixels when
          ' tiled.
          objGraph.DrawLine(Pens.Black, 0, 8, Width - 1, 8)
          objGraph.DrawLine(Pens.Black, 0, 9, Width - 1, 9)
          objGraph.DrawLine(Pens.Black, 0, 26, Width - 1, 26)
          objGraph.DrawLine(Pens.Black, 0, 27, Width - 1, 27)
        Case "Ed"
          ' tegole (mediterranee)
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          ' Horizontal rules at y 0, 17, 34 … 85; the one at 102 falls outside the 102-row bitmap.
          For intIdx1 As Integer = 0 To Height Step 17
            objGraph.DrawLine(Pens.Black, 0, intIdx1, Width - 1, intIdx1)
          Next
          For intIdx1 As Integer = 0 To Height Step 17
            For intIdx2 As Integer = 0 To Width Step 11
              ' Each 11-pixel column gets a down-right diagonal from the left and its mirror
              ' counted from the right edge; the full-width line at intIdx1 + 8 splits each
              ' 17-pixel band.
              objGraph.DrawLine(Pens.Black, intIdx2, intIdx1, intIdx2 + 10, intIdx1 + 16)
              objGraph.DrawLine(Pens.Black, Width - intIdx2 - 1, intIdx1, Width - intIdx2 - 10 - 1, intIdx1 + 16)
              objGraph.DrawLine(Pens.Black, 0, intIdx1 + 8, Width - 1, intIdx1 + 8)
            Next
          Next
        Case "Xd"
          ' tegole (romane)
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          For intIdx1 As Integer = 0 To Height Step 11
            For intIdx2 As Integer = 0 To Width Step 11
              ' Crossing diagonals on an 11-pixel grid; the second is mirrored by measuring from
              ' Width - 1.
              objGraph.DrawLine(Pens.Black, intIdx2, intIdx1, intIdx2 + 10, intIdx1 + 10)
              objGraph.DrawLine(Pens.Black, Width - intIdx2 - 1, intIdx1, Width - intIdx2 - 10 - 1, intIdx1 + 10)
            Next
          Next
        Case "Vd"
          ' tegole (portoghese)
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          For intIdx1 As Integer = 0 To Height Step 11
            For intIdx2 As Integer = 0 To Width Step 11
              ' Only the mirrored diagonal of the Xd grid is drawn.
              objGraph.DrawLine(Pens.Black, Width - intIdx2 - 1, intIdx1, Width - intIdx2 - 10 - 1, intIdx1 + 10)
            Next
          Next
        Case "Yd"
          ' mattoni (pieni, orizzontali)
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          For intIdx1 As Integer = 0 To Height Step 11
            For intIdx2 As Integer = 0 To Width Step 11
              objGraph.DrawLine(Pens.Black, Width - intIdx2 - 1, intIdx1, Width - intIdx2 - 10 - 1, intIdx1 + 10)
              ' Adds short vertical ticks beside each mirrored diagonal on the 11-pixel grid.
              objGraph.DrawLine(Pens.Black, Width - intIdx2 - 6, intIdx1 - 1, Width - intIdx2 - 6, intIdx1)
              objGraph.DrawLine(Pens.Black, Width - intIdx2 - 10 - 1, intIdx1 + 4, Width - intIdx2 - 10 - 1, intIdx1 + 3)
            Next
          Next
        Case "Kd"
          ' mattoni (pieni, tratteggiati)
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          ' A dashed pen is needed here, so a private Pen is created and disposed after the loops;
          ' the shared Pens.Black used elsewhere must not be disposed.
          Dim objPen As New Pen(Color.Black)
          objPen.DashStyle = Drawing2D.DashStyle.Dash
          For intIdx1 As Integer = 0 To Height Step 11
            For intIdx2 As Integer = 0 To Width Step 11
              objGraph.DrawLine(objPen, intIdx2, intIdx1, intIdx2 + 10, intIdx1 + 10)
              objGraph.DrawLine(objPen, Width - intIdx2 - 1, intIdx1, Width - intIdx2 - 10 - 1, intIdx1 + 10)
            Next
          Next
          objPen.Dispose()
        Case "K1d"
          ' mattoni (pieni)
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          For intIdx1 As Integer = 0 To Height Step 11
            For intIdx2 As Integer = 0 To Width Step 11
              objGraph.DrawLine(Pens.Black, intIdx2, intIdx1, intIdx2 + 10, intIdx1 + 10)
              objGraph.DrawLine(Pens.Black, Width - intIdx2 - 1, intIdx1, Width - intIdx2 - 10 - 1, intIdx1 + 10)
              objGraph.DrawLine(Pens.Black, Width - intIdx2 - 6, intIdx1 - 1, Width - intIdx2 - 6, intIdx1)
              objGraph.DrawLine(Pens.Black, intIdx2 - 1, intIdx1 + 5, intIdx2, intIdx1 + 5)
            Next
          Next
        Case "Hd"
          ' cemento cellulare
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          For intIdx1 As Integer = 0 To Height Step 15
            For intIdx2 As Integer = 0 To Width Step 14
              ' Six segments per 14×15 cell, through the points (3,0), (10,0), (13,7/8), (10,14),
              ' (3,14) and (0,7/8), give a closed outline.
              objGraph.DrawLine(Pens.Black, intIdx2 + 3, intIdx1, intIdx2 + 10, intIdx1)
              objGraph.DrawLine(Pens.Black, intIdx2 + 3, intIdx1, intIdx2, intIdx1 + 7)
              objGraph.DrawLine(Pens.Black, intIdx2, intIdx1 + 8, intIdx2 + 3, intIdx1 + 14)
              objGraph.DrawLine(Pens.Black, intIdx2 + 3, intIdx1 + 14, intIdx2 + 10, intIdx1 + 14)
              objGraph.DrawLine(Pens.Black, intIdx2 + 10, intIdx1 + 14, intIdx2 + 13, intIdx1 + 8)
              objGraph.DrawLine(Pens.Black, intIdx2 + 13, intIdx1 + 7, intIdx2 + 10, intIdx1)
            Next
          Next
        Case "Md"
          ' ferro
          objGraph.FillRectangle(Brushes.White, New Rectangle(0, 0, Width, Height))
          For intIdx1 As Integer = 0 To Height Step 16
            For intIdx2 As Integer = 0 To Width Step 13
              ' Each 13×16 cell gets a small bent-line figure built from six short segments.
              objGraph.DrawLine(Pens.Black, intIdx2, intIdx1, intIdx2 + 2, intIdx1)
              objGraph.DrawLine(Pens.Black, intIdx2 + 2, intIdx1, intIdx2 + 4, intIdx1 + 2)
              objGraph.DrawLine(Pens.Black, intIdx2 + 4, intIdx1 + 2, intIdx2 + 4, intIdx1 + 3)
              objGraph.DrawLine(Pens.Black, intIdx2 + 5, intIdx1 + 4, intIdx2 + 10, intIdx1 + 4)
              objGraph.DrawLine(Pens.Black, intIdx2 + 4, intIdx1 + 5, intIdx2 + 4, intIdx1 + 6)
              objGraph.DrawLine(Pens.Black, intIdx2 + 4, intIdx1 + 6, intIdx2 + 2, intIdx1 + 8)
            Next
          Next
      End Select

      ' The Graphics is released before returning, so the bitmap is free to feed a TextureBrush.
      objGraph.Dispose()

      Return objBitmap
    End Function
  End Class

  ''' <summary>
  ''' Pairs a pattern with its Spessore value. The pattern is read-only, so changing it goes through
  ''' ReplaceLayer.
  ''' </summary>
  Public Class EcLayer
    Private mobjPattern As IEcPattern
    Private msngSpess As Single
    Public Sub New(voPattern As IEcPattern, Optional vsngSpess As Single = 0)
      mobjPattern = voPattern
      msngSpess = vsngSpess
    End Sub

    Public ReadOnly Property Pattern As IEcPattern
      Get
        Return mobjPattern
      End Get
    End Property

    Public Property Spessore As Single
      Get
        Return msngSpess
      End Get
      Set(value As Single)
        msngSpess = value
      End Set
    End Property
  End Class

#Region "Properties & Vars"


  ''' <summary>
  ''' Every display setter here invalidates picDraw, so a change shows on the next paint.
  ''' </summary>
  Private meDrawMode As eLayersDrawMode = eLayersDrawMode.Left2Right
  <DefaultValue(eLayersDrawMode.Left2Right)>
  <Category("EcDati")>
  <Browsable(True)>
  <Description("Indica come disegnare la stratigrafia. Da sinistra verso destra, dall'alto verso il basso, anteprima")>
  Public Property DrawMode As eLayersDrawMode
    Get
      Return CType(meDrawMode, eLayersDrawMode)
    End Get
    Set(value As eLayersDrawMode)
      meDrawMode = value
      picDraw.Invalidate()
    End Set
  End Property

  ''' <summary>
  ''' -1, or any index that matches no layer, shows no highlight. Removing or moving layers leaves
  ''' this index unchanged.
  ''' </summary>
  Private mintSelectedLayer As Integer = -1
  <DefaultValue(-1)>
  <Category("EcDati")>
  <Browsable(True)>
  <Description("Ottiene o imposta il layer selezionato. -1 per cancellare la selezione")>
  Public Property SelectedLayer As Integer
    Get
      Return mintSelectedLayer
    End Get
    Set(value As Integer)
      ' Accepts any value below the layer count, negatives included; values at or above the count
      ' are ignored without error.
      If value < mlstLayers.Count Then
        mintSelectedLayer = value
        picDraw.Invalidate()
      End If
    End Set
  End Property

  Private mblnShowSelection As Boolean = False
  <DefaultValue(False)>
  <Category("EcDati")>
  <Browsable(True)>
  <Description("Ottiene o imposta la visualizzazione del layer selezionato")>
  Public Property ShowSelection As Boolean
    Get
      Return mblnShowSelection
    End Get
    Set(value As Boolean)
      mblnShowSelection = value
      picDraw.Invalidate()
    End Set
  End Property

  Private mblnShowIndices As Boolean = False
  <DefaultValue(False)>
  <Category("EcDati")>
  <Browsable(True)>
  <Description("Ottiene o imposta la visualizzazione degli indici dei layer")>
  Public Property ShowIndices As Boolean
    Get
      Return mblnShowIndices
    End Get
    Set(value As Boolean)
      mblnShowIndices = value
      picDraw.Invalidate()
    End Set
  End Property

  Private mblnShowBorderLayer As Boolean = True
  <DefaultValue(True)>
  <Category("EcDati")>
  <Browsable(True)>
  <Description("Ottiene o imposta la visualizzazione del bordo dei layer")>
  Public Property ShowBorderLayers As Boolean
    Get
      Return mblnShowBorderLayer
    End Get
    Set(value As Boolean)
      mblnShowBorderLayer = value
      picDraw.Invalidate()
    End Set
  End Property

  ''' <summary>
  ''' Total margin: drawStratigraphy takes it off the drawable width and height and offsets the
  ''' layout by half of it on each side.
  ''' </summary>
  Private msngMargin As Single = 25
  <DefaultValue(False)>
  <Category("EcDati")>
  <Browsable(True)>
  <Description("Ottiene o imposta il margine da applicare all'area di disegno")>
  Public Property ImageMargin As Single
    Get
      Return msngMargin
    End Get
    Set(value As Single)
      msngMargin = value
      picDraw.Invalidate()
    End Set
  End Property

  ''' <summary>
  ''' Lower bound of the scale domain. While the Spessore sum is below it, the layers fill only part
  ''' of the drawable length; above it, the sum fills the whole length.
  ''' </summary>
  Private msngMaxSpTot As Single = 500
  <DefaultValue(False)>
  <Category("EcDati")>
  <Browsable(True)>
  <Description("Ottiene o imposta il massimo spessore totale da considerare nel disegno")>
  Public Property MaxSpessoreTotale As Single
    Get
      Return msngMaxSpTot
    End Get
    Set(value As Single)
      msngMaxSpTot = value
      picDraw.Invalidate()
    End Set
  End Property

  ''' <summary>
  ''' Shadows the base property and also switches the background between white and
  ''' SystemColors.Control. A call through a Control-typed reference reaches only MyBase.Enabled and
  ''' skips the colour change. drawStratigraphy and drawPattern read Enabled to hide the selection
  ''' and use gray bitmaps.
  ''' </summary>
  Public Shadows Property Enabled As Boolean
    Get
      Return MyBase.Enabled
    End Get
    Set(value As Boolean)
      MyBase.Enabled = value
      picDraw.BackColor = CType(IIf(value, Color.White, SystemColors.Control), Color)
    End Set
  End Property

  ''' <summary>
  ''' Drawn centred in picDraw only when the list is empty and the string is not empty.
  ''' </summary>
  Private mstrNoLayerString As String = ""
  <DefaultValue("")>
  <Category("EcDati")>
  <Browsable(True)>
  <Description("Ottiene o imposta la scritta da visualizzare se non ci sono strati definiti")>
  <Localizable(True)>
  Public Property NoLayerString As String
    Get
      Return mstrNoLayerString
    End Get
    Set(value As String)
      mstrNoLayerString = value
      picDraw.Invalidate()
    End Set
  End Property

  ''' <summary>
  ''' List order is drawing order. msngSpessore is the running sum of every layer's Spessore,
  ''' adjusted by each mutator below instead of being recomputed when drawing.
  ''' </summary>
  Private mlstLayers As New List(Of EcLayer)
  Private msngSpessore As Single = 0

#End Region

#Region "Methods"

  Public Function LayerCount() As Integer
    Return mlstLayers.Count
  End Function

  ''' <summary>
  ''' Resets the sum along with the list so the scale domain falls back to MaxSpessoreTotale.
  ''' </summary>
  Public Sub Clear()
    mlstLayers.Clear()
    msngSpessore = 0
    picDraw.Invalidate()
  End Sub

  Public Sub AddLayer(voPattern As IEcPattern, vsngSpess As Single)
    mlstLayers.Add(New EcLayer(voPattern, vsngSpess))
    msngSpessore += vsngSpess
    picDraw.Invalidate()
  End Sub

  ''' <summary>
  ''' An index equal to Count appends; any other out-of-range index is ignored without error.
  ''' </summary>
  Public Sub InsertLayer(vintIdx As Integer, voPattern As IEcPattern, vsngSpess As Single)
    If 0 <= vintIdx AndAlso vintIdx <= mlstLayers.Count Then
      mlstLayers.Insert(vintIdx, New EcLayer(voPattern, vsngSpess))
      msngSpessore += vsngSpess
      picDraw.Invalidate()
    End If
  End Sub

  Public Sub RemoveLayer(vintIdx As Integer)
    If 0 <= vintIdx AndAlso vintIdx < mlstLayers.Count Then
      ' The removed layer's Spessore is subtracted before RemoveAt so the sum stays matched to the
      ' list.
      msngSpessore -= mlstLayers(vintIdx).Spessore
      mlstLayers.RemoveAt(vintIdx)
      picDraw.Invalidate()
    End If
  End Sub

  ''' <summary>
  ''' Subtracting the old value and adding the new keeps the running sum exact without rescanning
  ''' the list; the pattern is untouched.
  ''' </summary>
  Public Sub UpdateLayer(vintIdx As Integer, vsngSpess As Single)
    If 0 <= vintIdx AndAlso vintIdx < mlstLayers.Count Then
      msngSpessore -= mlstLayers(vintIdx).Spessore
      mlstLayers(vintIdx).Spessore = vsngSpess
      msngSpessore += vsngSpess
      picDraw.Invalidate()
    End If
  End Sub

  Public Sub ReplaceLayer(vintIdx As Integer, voPattern As IEcPattern, vsngSpess As Single)
    If 0 <= vintIdx AndAlso vintIdx < mlstLayers.Count Then
      msngSpessore -= mlstLayers(vintIdx).Spessore
      mlstLayers(vintIdx) = New EcLayer(voPattern, vsngSpess)
      msngSpessore += vsngSpess
      picDraw.Invalidate()
    End If
  End Sub

  ''' <summary>
  ''' Example with 5 layers, moving 1 to 3: the target becomes 4, so a copy goes in at 4 and the
  ''' original at 1 is removed, leaving the copy at 3. Moving 3 to 1 inserts at 1, shifts the
  ''' original to 4 and removes it. The sum is unchanged.
  ''' </summary>
  Public Sub MoveLayer(vintPrevIdx As Integer, vintNextIdx As Integer)
    If 0 <= vintPrevIdx AndAlso vintPrevIdx < mlstLayers.Count AndAlso 0 <= vintNextIdx AndAlso vintNextIdx < mlstLayers.Count AndAlso vintPrevIdx <> vintNextIdx Then
      Dim objLayer As EcLayer = mlstLayers(vintPrevIdx)
      If vintNextIdx > vintPrevIdx Then vintNextIdx += 1
      mlstLayers.Insert(vintNextIdx, New EcLayer(objLayer.Pattern, objLayer.Spessore))
      ' EcLayer shows no Equals override, so Remove matches by reference and deletes the original
      ' instance, not the freshly inserted copy.
      mlstLayers.Remove(objLayer)
      picDraw.Invalidate()
    End If
  End Sub

  ''' <summary>
  ''' Repaints only; used when pattern objects were changed outside these methods, such as a
  ''' BitmapPattern given a new bitmap.
  ''' </summary>
  Public Sub UpdateLayers()
    picDraw.Invalidate()
  End Sub

#End Region


  Private Sub picDraw_Paint(sender As Object, e As PaintEventArgs) Handles picDraw.Paint
    drawStratigraphy(e.Graphics)
  End Sub

  Private Sub uecCtlStratigraphy_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
    mObjMatGraph.Dispose()
  End Sub

  Private Sub uecCtlStratigraphy_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    picDraw.Invalidate()
  End Sub

  ''' <summary>
  ''' Example: picDraw 425×325, margin 25, Spessore sum 200 and MaxSpessoreTotale 500. The domain is
  ''' 500, so X gives 500/400 = 1.25 per pixel and Y gives 500/300 ≈ 1.667. A 100 layer in
  ''' Left2Right is 80 px wide, all layers are 120 px tall, and they start at X = 212.5 − 80 =
  ''' 132.5.
  ''' </summary>
  Private Sub drawStratigraphy(vobjGraph As Graphics)
    Try

      '' determino il dominio da disegnare
      Dim sngDomain As Double = Math.Max(msngSpessore, msngMaxSpTot)


      '' determino l'area di disegno
      Dim sngMargin As Double = msngMargin
      Dim sngHeight As Double = picDraw.Height - sngMargin
      Dim sngWidth As Double = picDraw.Width - sngMargin

      '' determino il valore di m (metri per pixel)
      Dim sngXPerPixelForZ1 As Double = sngDomain / sngWidth
      ' Units of Spessore per pixel along each axis; both divide the same domain, so each axis is
      ' scaled to its own drawable length.
      Dim sngYPerPixelForZ1 As Double = sngDomain / sngHeight


      '' preparo le variabili per il disegno
      Dim sngX As Double = 0
      Dim sngWOffset As Double = 0
      Dim sngW As Double = 0
      Dim sngDeltaW As Double = 0

      Dim sngY As Double = 0
      Dim sngHOffset As Double = 0
      Dim sngH As Double = 0
      Dim sngDeltaH As Double = 0

      Select Case meDrawMode
        Case eLayersDrawMode.Left2Right
          ' Left2Right: every layer shares one height, the whole sum on the vertical scale (at
          ' least 1 px). The run is centred horizontally using the sum on the X scale, with its
          ' top at half the margin.
          sngDeltaH = Math.Max(msngSpessore / sngYPerPixelForZ1, 1)
          sngWOffset = picDraw.Width / 2 - msngSpessore / sngXPerPixelForZ1 / 2
          sngHOffset = sngMargin / 2

        Case eLayersDrawMode.Top2Bottom
          ' Top2Bottom: the common width is the sum divided by the vertical factor, placed at half
          ' the margin on the left and centred vertically.
          sngDeltaW = Math.Max(msngSpessore / sngYPerPixelForZ1, 1)
          sngWOffset = sngMargin / 2
          sngHOffset = picDraw.Height / 2 - msngSpessore / sngYPerPixelForZ1 / 2

        Case eLayersDrawMode.Overview
          ' Overview: each layer gets the whole picture box with zero offsets.
          sngDeltaW = picDraw.Width
          sngDeltaH = picDraw.Height

      End Select


      '' qui assumo sngY che rappresenta la misura della grandezza disegnata
      Dim intCount As Integer = mlstLayers.Count
      If intCount > 0 Then
        For intIdx As Integer = 0 To intCount - 1

          '' se sto disegnando layer per layer dinamico allora modifico
          '' lo spessore dinamico del layer che sto considerando
          '' nell'else uso la metrica finale
          Select Case meDrawMode
            Case eLayersDrawMode.Left2Right
              ' Each layer's width is its own Spessore on the X scale, at least 1 px, so a zero
              ' value stays visible.
              sngDeltaW = Math.Max(CType(mlstLayers(intIdx).Spessore / sngXPerPixelForZ1, Double), 1)

              If Enabled AndAlso mblnShowSelection AndAlso intIdx = mintSelectedLayer Then
                ' The red strip spans the full box height from y 0 and is drawn before the
                ' pattern, so it shows above and below the layer rectangle once the pattern covers
                ' the middle.
                vobjGraph.FillRectangle(Brushes.Red, CType(sngX + sngWOffset, Single), CType(sngY, Single), CType(sngDeltaW, Single), CType(picDraw.Height, Single))
              End If

            Case eLayersDrawMode.Top2Bottom
              sngDeltaH = Math.Max(CType(mlstLayers(intIdx).Spessore / sngYPerPixelForZ1, Double), 1)

              If Enabled AndAlso mblnShowSelection AndAlso intIdx = mintSelectedLayer Then
                vobjGraph.FillRectangle(Brushes.Red, CType(sngX, Single), CType(sngY + sngHOffset, Single), CType(picDraw.Width, Single), CType(sngDeltaH, Single))
              End If

          End Select

          '' disegno
          Dim objRectF As New RectangleF(sngX + sngWOffset, sngY + sngHOffset, sngW + sngDeltaW, sngH + sngDeltaH)

          ' In Overview, drawPattern ignores the pattern's wrap mode and fits the bitmap into the
          ' rectangle.
          drawPattern(vobjGraph, mlstLayers(intIdx).Pattern, objRectF, CType(IIf(meDrawMode = eLayersDrawMode.Overview, True, False), Boolean))
          If ShowBorderLayers Then
            vobjGraph.DrawRectangle(Pens.Gray, CType(sngX + sngWOffset, Single), CType(sngY + sngHOffset, Single), CType(sngW + sngDeltaW, Single), CType(sngH + sngDeltaH, Single))
          End If

          If mblnShowIndices Then
            ' A 5-point font is made and disposed for each layer; "00" is measured to centre the
            ' number.
            Dim objFont As Font = New Font(Font.Name, 5, FontStyle.Regular)
            Dim szString As SizeF = vobjGraph.MeasureString("00", objFont)
            Dim sngFontPosX As Single = 0
            Dim sngFontPosY As Single = 0

            Select Case meDrawMode
              Case eLayersDrawMode.Left2Right
                ' Left2Right puts the index centred under the layer, and Top2Bottom puts it to the
                ' right, centred on the layer's height.
                sngFontPosX = CType(sngX + sngWOffset + sngDeltaW / 2 - szString.Width / 2, Single)
                sngFontPosY = CType(sngY + sngHOffset + sngDeltaH, Single)

              Case eLayersDrawMode.Top2Bottom
                sngFontPosX = CType(sngX + sngWOffset + sngDeltaW, Single)
                sngFontPosY = CType(sngY + sngHOffset + sngDeltaH / 2 - szString.Height / 2, Single)

            End Select

            vobjGraph.DrawString(String.Format("{0}", intIdx + 1), objFont, Brushes.Black, sngFontPosX, sngFontPosY)
            objFont.Dispose()
          End If

          ' Only the stacking coordinate advances. Overview advances neither, so every layer is
          ' drawn into the same rectangle and later layers paint over earlier ones.
          Select Case meDrawMode
            Case eLayersDrawMode.Left2Right
              sngX += CType(sngDeltaW, Single)
            Case eLayersDrawMode.Top2Bottom
              sngY += CType(sngDeltaH, Single)
          End Select

        Next

      Else
        If NoLayerString.Length > 0 Then
          Dim objRect As Rectangle = picDraw.ClientRectangle
          Dim objSize As Size = vobjGraph.MeasureString(NoLayerString, Font).ToSize
          ' Centres the text using its measured size within picDraw's client area.
          Dim intPosX As Integer = CType((objRect.Width - objSize.Width) / 2, Integer)
          Dim intPosY As Integer = CType((objRect.Height - objSize.Height) / 2, Integer)
          Using objTextBrush As New SolidBrush(ForeColor)
            vobjGraph.DrawString(NoLayerString, Font, objTextBrush, intPosX, intPosY)
          End Using
        End If
      End If

    Catch ex As Exception
    End Try

  End Sub

  ''' <summary>
  ''' Fills one layer rectangle with the pattern through a TextureBrush. The scale, rotation and
  ''' offsets come from the wrap mode, or from fit-and-centre in Overview. Nothing is drawn when the
  ''' pattern or its bitmap is Nothing.
  ''' </summary>
  Private Sub drawPattern(vobjGraph As Graphics, voPattern As IEcPattern, vobjRect As RectangleF, Optional vblnOverview As Boolean = False)
    If voPattern IsNot Nothing Then
      Dim objBitmap As Bitmap = voPattern.Bitmap
      If objBitmap IsNot Nothing Then
        Dim sngScaleX As Single = 1, sngScaleY As Single = 1, sngAngle As Single = 0
        Dim sngTranslateX As Single = 0, sngTranslateY As Single = 0
        Dim eBrushWrapMode As Drawing2D.WrapMode = Drawing2D.WrapMode.Clamp


        ' se non è la modalità anteprima allora uso la modalità di disegno del pattern
        If vblnOverview = False Then

          Select Case voPattern.DrawPatternWrapMode

            Case ePatternWrapMode.Clamp
              ' non si deve fare nulla

            Case ePatternWrapMode.Stretch
              ' il pattern è stirato con le dimensioni del layer
              sngScaleX = Math.Min(vobjRect.Width / voPattern.Width, vobjRect.Height / voPattern.Height)
              sngScaleY = sngScaleX

            Case ePatternWrapMode.Tile
              ' il pattern è ripetuto più volte
              eBrushWrapMode = CType(Drawing2D.WrapMode.Tile, Drawing2D.WrapMode)

            Case ePatternWrapMode.TileStretch
              ' il pattern è stirato e si ripete più volte

              ' rapporto effettivo larghezza/altezza
              Dim sngFactor As Single = CType((voPattern.Width / voPattern.Height), Single)
              eBrushWrapMode = CType(Drawing2D.WrapMode.Tile, Drawing2D.WrapMode)

              Select Case meDrawMode

                Case eLayersDrawMode.Left2Right
                  ' Scales the pattern's width to the layer width and rotates by 90. Example Hd
                  ' 140×150 on an 80-wide layer: scaleX = 0.571, factor 0.933, scaleY ≈ 0.612.
                  sngScaleX = vobjRect.Width / voPattern.Width
                  sngScaleY = sngScaleX / sngFactor
                  sngAngle = 90

                Case eLayersDrawMode.Top2Bottom
                  ' Scales the pattern's height to the layer height without rotation, deriving X
                  ' from the ratio.
                  sngScaleY = vobjRect.Height / voPattern.Height
                  sngScaleX = sngScaleY / sngFactor
                  sngAngle = 0

              End Select

          End Select

        Else
          ' si tratta del caso dove è in modalità anteprima, si fa lo stretch di tutti i layer dentro il rettangolo
          Dim sngFactor As Single = Math.Min(vobjRect.Width / voPattern.Width, vobjRect.Height / voPattern.Height)
          sngScaleX = sngFactor
          sngScaleY = sngFactor
          sngTranslateX = (vobjRect.Width - (voPattern.Width * sngFactor)) / 2
          sngTranslateY = (vobjRect.Height - (voPattern.Height * sngFactor)) / 2

        End If

        '' costruisco il pennello
        Dim objGrayBitmap As Bitmap = Nothing
        ' When disabled, the bitmap from EcBase.CreateGrayscaledBitmap is used for the brush and
        ' disposed after the fill.
        If Not Enabled Then objGrayBitmap = EcBase.CreateGrayscaledBitmap(objBitmap)
        Dim objBrush As New TextureBrush(CType(IIf(Enabled, objBitmap, objGrayBitmap), Bitmap))
        objBrush.WrapMode = eBrushWrapMode

        '' qui lo muovo nel layer successivo
        objBrush.TranslateTransform(sngTranslateX, sngTranslateY)

        objBrush.TranslateTransform(vobjRect.X, vobjRect.Y)
        objBrush.ScaleTransform(sngScaleX, sngScaleY)
        objBrush.TranslateTransform(voPattern.Width / 2, voPattern.Height / 2)
        objBrush.RotateTransform(sngAngle)
        objBrush.TranslateTransform(-voPattern.Width / 2, -voPattern.Height / 2)

        '' disegno il rettangolo
        vobjGraph.FillRectangle(objBrush, vobjRect)
        objBrush.Dispose()
        If objGrayBitmap IsNot Nothing Then objGrayBitmap.Dispose()
        ' DrawedPattern builds a new bitmap on every Bitmap read, so that copy is released here. A
        ' BitmapPattern's bitmap belongs to the pattern and is kept.
        If TypeOf voPattern Is DrawedPattern Then objBitmap.Dispose()

      End If
    End If
  End Sub


End Class
