' Draws a rotatable wireframe view of a two-dimensional table, chosen by a type flag, on a
' borderless form with rounded corners. DrawSurface runs the steps in a fixed order:
' ComputeRotationMatrix, then LoadTheData, which copies the table into xData, yData and zData,
' sizes the form and builds world coordinates in Points and Axes. TransformTheData then rotates
' those coordinates into pixel positions in each Trans array, and drawBoundry and setupLables
' finish the pass. The Paint handler only reads the stored Trans values, so every key, menu or
' external change must call DrawSurface before Refresh. The view (zoom and angles) is restored
' from per-type globals on Load and written back on Deactivate, and the window position goes to
' the saveWindow slot named by WindowNumber.
Imports System.Math
Imports System.Drawing.Drawing2D
Public Class frm3dPlot

    ''' <summary>
    ''' A point in homogeneous form (x, y, z, 1). Coord holds the scaled data position before
    ''' rotation. Both arrays must be ReDim'd to four elements before use; Load does this for the
    ''' centre point, the axes and every grid node.
    ''' </summary>
    Private Structure Point3D
        Dim Coord As Single()
        Dim Trans As Single()       'Transformed coordinates
    End Structure

    ''' <summary>
    ''' Base side of the square form in pixels. LoadTheData multiplies it by zoomFrame, so zoomFrame
    ''' 1.05 gives 420.
    ''' </summary>
    Const InitialHeigthWidth As Integer = 400
    ''' <summary>
    ''' Each zoom step multiplies or divides zoomAxis by this factor, so two steps in give 1.21
    ''' times the plot size.
    ''' </summary>
    Const ZoomAxisFactor As Double = 1.1
    ''' <summary>
    ''' Each size step grows or shrinks the form by 5 percent.
    ''' </summary>
    Const ZoomFrameFactor As Double = 1.05

    Dim zoomAxis As Single        'Scale factor between world coordinate and displayed coordinate
    Dim zoomFrame As Single       'Size of the displayed frame
    ''' <summary>
    ''' Index into saveWindow for position and open state. It is set by setupLables from the type
    ''' flag, so setupLables must run before SetupWindow or SaveFormPosition.
    ''' </summary>
    Dim WindowNumber As Integer
    ''' <summary>
    ''' Reused for the form outline. drawBoundry resets it on every call so that figures do not pile
    ''' up.
    ''' </summary>
    Dim mypath As New GraphicsPath

    ''' <summary>
    ''' Upper indices of the current grid, set by LoadTheData. Loops elsewhere use Byte counters, so
    ''' both must stay below 255.
    ''' </summary>
    Dim iMax, jMax As UInt16
    Dim centerPoint As Point3D
    ''' <summary>
    ''' Four reference points: the grid origin corner, the end of the x range, the end of the y
    ''' range and a z tip 100 units up. DrawCurrentSurface draws the first two axes from these.
    ''' </summary>
    Dim Axes(3) As Point3D
    ''' <summary>
    ''' Grid of nodes, one per table cell. Load allocates it once, and LoadTheData fills it without
    ''' resizing.
    ''' </summary>
    Dim Points(,) As Point3D
    ''' <summary>
    ''' Set by LoadTheData to half the client size and subtracted from every coordinate, which
    ''' centres the grid's corner area on the origin before rotation.
    ''' </summary>
    Dim xTranslation As Single
    Dim yTranslation As Single
    Dim zTranslation As Single
    ''' <summary>
    ''' Angles in radians. ComputeRotationMatrix reads only the x and z angles; all three are stored
    ''' and restored per type.
    ''' </summary>
    Dim xRotationAngle As Double
    Dim yRotationAngle As Double
    Dim zRotationAngle As Double
    ''' <summary>
    ''' Rebuilt by ComputeRotationMatrix at the start of every DrawSurface.
    ''' </summary>
    Dim rotationMatrix(3, 3) As Double
    Dim translationMatrix(3, 3) As Double
    Dim xAxesLabelAngle As Single
    Dim yAxesLabelAngle As Single
    ''' <summary>
    ''' Pixels per data unit on each axis, recomputed in LoadTheData from the data range, the client
    ''' size and zoomAxis.
    ''' </summary>
    Dim xScale As Single
    Dim yScale As Single
    Dim zScale As Single

    ''' <summary>
    ''' Data ranges found in LoadTheData. They fix the scales and the axis end points.
    ''' </summary>
    Dim xMin As Single
    Dim xMax As Single
    Dim yMax As Single
    Dim yMin As Single
    Dim zMax As Single
    Dim zMin As Single

    Dim mouseDownFlag As Boolean
    Dim distanceToCenter As Single
    ''' <summary>
    ''' Fixed by the constructor. It selects the source table, labels, dot colours, pen colour and
    ''' the saved-view globals used.
    ''' </summary>
    Dim dataTypeFlag As Byte
    ''' <summary>
    ''' True between MouseDown and MouseUp, while the borderless form is being dragged.
    ''' </summary>
    Dim frmMoveFlag As Boolean
    ''' <summary>
    ''' Grab point of the drag, in form-relative pixels. MouseMove keeps this point under the
    ''' cursor.
    ''' </summary>
    Dim pointClicked As Point

    Dim lookupRpm1Save As Byte
    Dim lookupRpm2Save As Byte
    Dim lookupLoad1Save As Byte
    Dim lookupLoad2Save As Byte

    ''' <summary>
    ''' Working copies of the plotted table: x values per column i, y values per column j, and
    ''' heights zData(i, j). They are rebuilt on every LoadTheData.
    ''' </summary>
    Dim xData() As Single
    Dim yData() As Single
    Dim zData(,) As Single

    ''' <summary>
    ''' Overwrites a 4x4 matrix (bounds 0..3 in each dimension) with the identity.
    ''' </summary>
    Sub MakeIdentity(ByRef M As Double(,))
        Dim i, j As Byte

        For i = 0 To 3
            For j = 0 To 3
                If i = j Then
                    M(i, j) = 1
                Else
                    M(i, j) = 0
                End If
            Next j
        Next i

    End Sub

    'R = A * B

    Sub MatrixMatrixMult(ByRef R As Double(,), ByVal A As Double(,), ByVal B As Double(,))
        ' Plain row-by-column product of two 4x4 matrices. Arrays are references even when passed
        ' ByVal, so R must be a different array from A and B, or later sums would read entries
        ' already overwritten. Each sum builds up in Single precision before it is stored.
        Dim i, j, k As Byte
        Dim sum As Single

        For i = 0 To 3
            For j = 0 To 3
                sum = 0
                For k = 0 To 3
                    sum = sum + A(i, k) * B(k, j)
                Next k
                R(i, j) = sum
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Treats Ppt as a row vector: Rpt(i) is the sum of Ppt(j) * A(j, i), which is Ppt times column
    ''' i of A. The first three results are then divided by the fourth. With the matrices from
    ''' ComputeRotationMatrix, the last column is (0,0,0,1) and every point has Ppt(3) = 1, so w is
    ''' 1 and the division leaves x, y and z unchanged. Rpt must already hold four elements.
    ''' </summary>
    Sub VectorMatrixMult(ByRef Rpt As Single(), ByVal Ppt As Single(), ByVal A As Double(,))
        Dim i, j As Byte
        Dim w As Single

        For i = 0 To 3
            w = 0
            For j = 0 To 3
                w = w + Ppt(j) * A(j, i)
            Next j
            Rpt(i) = w
        Next i

        ' After the loop, w still holds the fourth component, the one computed for i = 3.
        Rpt(0) = Rpt(0) / w
        Rpt(1) = Rpt(1) / w
        Rpt(2) = Rpt(2) / w
        Rpt(3) = 1

    End Sub

    ''' <summary>
    ''' Identity matrix with the three translations in rows 0 to 2 of column 3.
    ''' </summary>
    Private Sub ComputeTranslationMatrix(ByRef matrix As Double(,))
        MakeIdentity(matrix)
        matrix(0, 3) = xTranslation
        matrix(1, 3) = yTranslation
        matrix(2, 3) = zTranslation
    End Sub

    ''' <summary>
    ''' Builds tx as a turn about the z axis by zRotationAngle and ty as a turn about the x axis by
    ''' xRotationAngle, then stores t = tx * ty. Under the row-vector use in VectorMatrixMult, a
    ''' point is first spun by tx and then tilted by ty. For example, a z angle of 0 makes tx the
    ''' identity, so t equals ty.
    ''' </summary>
    Private Sub ComputeRotationMatrix(ByRef t As Double(,))
        Dim cs As Double
        Dim ss As Double
        Dim tx(3, 3) As Double
        Dim ty(3, 3) As Double

        MakeIdentity(tx)
        MakeIdentity(ty)

        cs = Math.Cos(zRotationAngle)
        ss = Math.Sin(zRotationAngle)

        ' Because vectors multiply from the left, this layout gives x' = x*cos + y*sin and y' =
        ' -x*sin + y*cos.
        tx(0, 0) = cs
        tx(1, 0) = ss
        tx(0, 1) = -ss
        tx(1, 1) = cs

        cs = Math.Cos(xRotationAngle)
        ss = Math.Sin(xRotationAngle)

        ty(1, 1) = cs
        ty(2, 1) = ss
        ty(1, 2) = -ss
        ty(2, 2) = cs

        ' Matrix products do not commute, so swapping tx and ty would tilt the grid before
        ' spinning it and change the view.
        MatrixMatrixMult(t, tx, ty)

    End Sub

    ''' <summary>
    ''' Rebuilds all geometry but does not repaint; callers follow it with Refresh. LoadTheData must
    ''' come before TransformTheData because it fills Coord, the translations and the centre point.
    ''' drawBoundry must come after LoadTheData because it reads the form size that LoadTheData
    ''' sets.
    ''' </summary>
    Public Sub DrawSurface()

        ComputeRotationMatrix(rotationMatrix)
        LoadTheData()
        TransformTheData()
        drawBoundry()
        setupLables()

    End Sub

    ''' <summary>
    ''' Copies the selected table into the working arrays, resizes the form, finds the data ranges
    ''' and scales, and writes the world coordinates of every grid node and axis point. Its Byte
    ''' counters need bounds below 255. The resulting iMax and jMax must fit inside the Points array
    ''' that Load allocated.
    ''' </summary>
    Private Sub LoadTheData()

        Dim i, j As Byte
        ' Index of the PWM or compensation table. It stays -1 unless a GRAPH_TYPE window number
        ' matches.
        Dim k As Int32 = -1
        Dim xTmp, yTmp, zTmp As Single

        ' The first pass only sizes the arrays; the second pass below fills them.
        Select Case dataTypeFlag
            Case GRAPH_TYPE
                Select Case windowWithFocus
                    Case frmPwm0WindowNumber To frmPwm7WindowNumber
                        ' For PWM tables, the table's yArray runs along the plot's x axis and its
                        ' xArray along the y axis. Sizes are taken from table 0, so table k is
                        ' read assuming the same bounds.
                        ReDim xData(UBound(engineData.pwm(0).yArray))
                        ReDim yData(UBound(engineData.pwm(0).xArray))
                        ReDim zData(UBound(engineData.pwm(0).array, 1), UBound(engineData.pwm(0).array, 2))
                        k = windowWithFocus - frmPwm0WindowNumber
                    Case frmCompA0WindowNumber, frmCompA1WindowNumber, frmCompA2WindowNumber, frmCompA3WindowNumber
                        ' Compensation arrays are stored row-first, so their second dimension
                        ' becomes the plot's x index.
                        ReDim xData(UBound(engineData.comp(0).array, 2))
                        ReDim yData(UBound(engineData.comp(0).array, 1))
                        ReDim zData(UBound(engineData.comp(0).array, 2), UBound(engineData.comp(0).array, 1))
                        k = windowWithFocus - frmCompA0WindowNumber
                End Select
            Case Else
                If engineData.smallTableFlag = 1 Then
                    ReDim xData(SMALL_TABLE_RPM_INDEX_MAX)
                    ReDim yData(SMALL_TABLE_LOAD_INDEX_MAX)
                    ReDim zData(SMALL_TABLE_RPM_INDEX_MAX, SMALL_TABLE_LOAD_INDEX_MAX)
                Else
                    ReDim xData(RPM_INDEX_MAX)
                    ReDim yData(LOAD_INDEX_MAX)
                    ReDim zData(RPM_INDEX_MAX, LOAD_INDEX_MAX)
                End If
        End Select

        ' If GRAPH_TYPE matched neither window range, xData was never allocated and UBound throws.
        ' The Catch then falls back to a single point at zero.
        Try
            iMax = UBound(xData)
            jMax = UBound(yData)
        Catch
            Debug.Print("No Graph")
            iMax = 0
            jMax = 0
            ReDim xData(0)
            ReDim yData(0)
            ReDim zData(0, 0)
        End Try

        Select Case dataTypeFlag
            Case FUEL_TYPE
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next i
                For j = 0 To jMax
                    yData(j) = arrayData.loadArray(j)
                Next j
                For i = 0 To iMax
                    For j = 0 To jMax
                        ' The height for load column j comes from raw column LOAD_INDEX_MAX - j,
                        ' so j = 0 reads the last column. DrawCurrentSurface uses the same flip
                        ' for dot colours, the lookup cross and the selected cell, so all of these
                        ' must change together.
                        zData(i, j) = arrayData.fuel.raw(i, LOAD_INDEX_MAX - j)
                    Next j
                Next i

            Case IGNITION_TYPE
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next i
                For j = 0 To jMax
                    yData(j) = arrayData.loadArray(j)
                Next j
                For i = 0 To iMax
                    For j = 0 To jMax
                        zData(i, j) = arrayData.ignition.raw(i, LOAD_INDEX_MAX - j)
                    Next j
                Next i
            Case LAMBDA_CORRECTION_TYPE
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next i
                For j = 0 To jMax
                    yData(j) = arrayData.loadArray(j)
                Next j
                For i = 0 To iMax
                    For j = 0 To jMax
                        zData(i, j) = arrayData.lambdaCorrectionArray(i, LOAD_INDEX_MAX - j)
                    Next j
                Next i
            Case LAMBDA_DESIRED_TYPE
                For i = 0 To iMax
                    xData(i) = arrayData.rpmArray(i)
                Next i
                For j = 0 To jMax
                    yData(j) = arrayData.loadArray(j)
                Next j
                For i = 0 To iMax
                    For j = 0 To jMax
                        zData(i, j) = arrayData.desiredLambda.raw(i, LOAD_INDEX_MAX - j)
                    Next j
                Next i

            Case GRAPH_TYPE
                Select Case windowWithFocus
                    Case frmPwm0WindowNumber To frmPwm7WindowNumber
                        For i = 0 To iMax
                            For j = 0 To jMax
                                ' PWM heights are copied without transposing, unlike the
                                ' compensation case below.
                                zData(i, j) = engineData.pwm(k).array(i, j)
                            Next j
                        Next i
                        For i = 0 To iMax
                            xData(i) = engineData.pwm(k).yArray(i)
                        Next i
                        For j = 0 To jMax
                            yData(j) = engineData.pwm(k).xArray(j)
                        Next j
                    Case frmCompA0WindowNumber, frmCompA1WindowNumber, frmCompA2WindowNumber, frmCompA3WindowNumber
                        For i = 0 To iMax
                            For j = 0 To jMax
                                ' Transposed read: plot node (i, j) takes array row j, column i.
                                zData(i, j) = engineData.comp(k).array(j, i)
                            Next j
                        Next i
                        For i = 0 To iMax
                            ' Compensation tables have no axis arrays here, so indices are
                            ' plotted. y runs backwards; jMax = 3 gives 3, 2, 1, 0.
                            xData(i) = i
                        Next i
                        For j = 0 To jMax
                            yData(j) = jMax - j
                        Next j
                End Select

            ' Other types keep the zeros that ReDim gave them, which gives a flat grid. The
            ' explicit zeroing covers the single-point case.
            Case Else
                If iMax = 0 Then
                    yData(0) = 0
                    xData(0) = 0
                    zData(0, 0) = 0
                End If


        End Select


        ' The form is resized first because the translations and scales below read
        ' ClientRectangle. With no border set in Load, the client size equals the form size.
        Me.Height = InitialHeigthWidth * zoomFrame
        Me.Width = InitialHeigthWidth * zoomFrame

        ' With a 400-pixel client, the translations are 200, so a node at (xMin, yMin) sits at
        ' (-200, -200) before rotation.
        xTranslation = Me.ClientRectangle.Width / 2
        yTranslation = Me.ClientRectangle.Height / 2
        zTranslation = 0

        ' Ranges start from element 0 and scan the rest, so a single-point grid gives min = max.
        xMax = xData(0)              'compute new xMax, xMin, yMin, yMax and zMin zMax
        xMin = xData(0)
        For i = 1 To iMax
            xTmp = xData(i)
            If xTmp > xMax Then xMax = xTmp
            If xTmp < xMin Then xMin = xTmp
        Next

        yMax = yData(0)
        yMin = yData(0)
        For j = 1 To jMax
            yTmp = yData(j)
            If yTmp > yMax Then yMax = yTmp
            If yTmp < yMin Then yMin = yTmp
        Next

        zMin = zData(0, 0)
        zMax = zData(0, 0)

        For i = 0 To iMax
            For j = 0 To jMax
                zTmp = zData(i, j)
                If zTmp > zMax Then zMax = zTmp
                If zTmp < zMin Then zMin = zTmp
            Next j
        Next i

        ' The x span fills 75 percent of the client width. A span of 6500 on a 400-pixel client
        ' gives 300 / 6500, about 0.046 pixels per unit. A zero span is replaced by 1 to avoid
        ' dividing by zero.
        xScale = xMax - xMin
        If xScale = 0 Then xScale = 1
        xScale = 0.75 * Me.ClientRectangle.Width / xScale
        yScale = yMax - yMin
        If yScale = 0 Then yScale = 1
        yScale = 0.75 * Me.ClientRectangle.Height / yScale
        zScale = zMax - zMin
        ' For a flat surface, zMax stands in for the span (or 1 when everything is 0). Every node
        ' then has z - zMin = 0, so the surface still lies at height 0.
        If zScale = 0 Then
            If zMax = 0 Then
                zScale = 1
            Else : zScale = zMax
            End If
        End If
        ' The z span fills half the client height.
        zScale = 0.5 * Me.ClientRectangle.Height / zScale

        ' zoomAxis scales the data inside a fixed form; zoomFrame instead changes the form size.
        xScale = xScale * zoomAxis
        yScale = yScale * zoomAxis
        zScale = zScale * zoomAxis


        ' Axis points use the same mapping as the grid nodes, so Axes(0) coincides with node (0,
        ' 0) when xData(0) and yData(0) are the minima. The z tip is a fixed 100 units high and is
        ' not scaled.
        Axes(0).Coord(0) = -xTranslation
        Axes(0).Coord(1) = -yTranslation
        Axes(0).Coord(2) = -zTranslation
        Axes(0).Coord(3) = 1

        Axes(1).Coord(0) = (xMax - xMin) * xScale - xTranslation
        Axes(1).Coord(1) = -yTranslation
        Axes(1).Coord(2) = -zTranslation
        Axes(1).Coord(3) = 1

        Axes(2).Coord(0) = -xTranslation
        Axes(2).Coord(1) = (yMax - yMin) * yScale - yTranslation
        Axes(2).Coord(2) = -zTranslation
        Axes(2).Coord(3) = 1

        Axes(3).Coord(0) = -xTranslation
        Axes(3).Coord(1) = -yTranslation
        Axes(3).Coord(2) = 100 - zTranslation
        Axes(3).Coord(3) = 1

        For i = 0 To iMax
            For j = 0 To jMax
                ' Each coordinate is (value - minimum) * scale - translation. For example, x =
                ' xMin maps to -200 on a 400-pixel client. Heights start at 0 for zMin and are not
                ' offset.
                Points(i, j).Coord(0) = (xData(i) - xMin) * xScale - xTranslation
                Points(i, j).Coord(1) = (yData(j) - yMin) * yScale - yTranslation
                Points(i, j).Coord(2) = (zData(i, j) - zMin) * zScale
                Points(i, j).Coord(3) = 1
            Next j
        Next i

        ' Middle node of the grid, with its height forced to 0. iMax = 15 gives i = 7.
        ' TransformTheData uses this node to centre the picture.
        i = Int(iMax / 2)
        j = Int(jMax / 2)

        centerPoint.Coord(0) = Points(i, j).Coord(0)
        centerPoint.Coord(1) = Points(i, j).Coord(1)
        centerPoint.Coord(2) = 0
        centerPoint.Coord(3) = Points(i, j).Coord(3)
    End Sub

    ''' <summary>
    ''' Rotates the centre node, then finds the shift that places it halfway across the client area
    ''' and 60 percent of the way down. That same shift is added to every node and axis point. For
    ''' example, on a 400x400 client a centre rotated to (10, -30) gives dx = 190 and dy = 270. Only
    ''' Trans is written, so repeated calls with new angles start again from the unchanged Coord
    ''' values and do not compound.
    ''' </summary>
    Private Sub TransformTheData()

        Dim i, j As Byte
        Dim dx, dy, dz As Single

        'center point in the center of the visible area

        VectorMatrixMult(centerPoint.Trans, centerPoint.Coord, rotationMatrix)
        dx = Me.ClientRectangle.Width / 2 - centerPoint.Trans(0)
        dy = Me.ClientRectangle.Height * 0.6 - centerPoint.Trans(1)
        dz = 0

        For i = 0 To iMax
            For j = 0 To jMax
                VectorMatrixMult(Points(i, j).Trans, Points(i, j).Coord, rotationMatrix)
                Points(i, j).Trans(0) = Points(i, j).Trans(0) + dx
                Points(i, j).Trans(1) = Points(i, j).Trans(1) + dy
                Points(i, j).Trans(2) = Points(i, j).Trans(2) + dz
            Next j
        Next i

        For i = 0 To 3
            VectorMatrixMult(Axes(i).Trans, Axes(i).Coord, rotationMatrix)
            Axes(i).Trans(0) = Axes(i).Trans(0) + dx
            Axes(i).Trans(1) = Axes(i).Trans(1) + dy
            Axes(i).Trans(2) = Axes(i).Trans(2) + dz
        Next i

    End Sub

    ''' <summary>
    ''' Masking with Keys.KeyCode drops the modifiers, so Shift+Up rotates just like Up. Each arrow
    ''' step is 3.14159 / 36, about 0.0873 radians or 5 degrees. Up and Down tilt through the x
    ''' angle; Left and Right spin through the z angle. Keys not listed go to the base class and
    ''' cause no redraw. Handled keys rebuild the geometry and return True, so the key goes no
    ''' further.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean

        Dim handled As Boolean = True
        Select Case keyData And Keys.KeyCode
            Case Keys.Up : xRotationAngle += 3.14159 / 36
            Case Keys.Down : xRotationAngle -= 3.14159 / 36
            Case Keys.Left : zRotationAngle += 3.14159 / 36
            Case Keys.Right : zRotationAngle -= 3.14159 / 36
            Case Keys.Add, Keys.Oemplus : zoomAxis = zoomAxis * ZoomAxisFactor
            Case Keys.Subtract, Keys.OemMinus : zoomAxis = zoomAxis / ZoomAxisFactor
            ' Page Up shrinks the form and Page Down grows it, matching the shortcut text set in
            ' Load.
            Case Keys.PageUp : zoomFrame = zoomFrame / ZoomFrameFactor
            Case Keys.PageDown : zoomFrame = zoomFrame * ZoomFrameFactor
            Case Else : Return MyBase.ProcessCmdKey(msg, keyData)
        End Select

        DrawSurface()
        Me.Refresh()
        Return handled
    End Function




    ''' <summary>
    ''' A white title marks the active plot; Deactivate turns it yellow.
    ''' </summary>
    Private Sub frm3dPlot_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Label1.ForeColor = Color.White
        Me.BackColor = Color.Black

    End Sub

    ''' <summary>
    ''' Stores the current zoom and angles in the globals for this plot type. The next plot window
    ''' of the same type reads them in Load and opens with the same view. All GRAPH_TYPE plots share
    ''' one set.
    ''' </summary>
    Private Sub frm3dPlot_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Dim k As Byte

        Label1.ForeColor = Color.Yellow
        Me.BackColor = Color.Black

        Select Case dataTypeFlag
            Case FUEL_TYPE
                zoomAxisFuel = zoomAxis
                zoomFrameFuel = zoomFrame
                xRotationAngleFuel = xRotationAngle
                yRotationAngleFuel = yRotationAngle
                zRotationAngleFuel = zRotationAngle
            Case IGNITION_TYPE
                zoomAxisIgnition = zoomAxis
                zoomFrameIgnition = zoomFrame
                xRotationAngleIgnition = xRotationAngle
                yRotationAngleIgnition = yRotationAngle
                zRotationAngleIgnition = zRotationAngle
            Case LAMBDA_CORRECTION_TYPE
                zoomAxisLambdaCorrection = zoomAxis
                zoomFrameLambdaCorrection = zoomFrame
                xRotationAngleLambdaCorrection = xRotationAngle
                yRotationAngleLambdaCorrection = yRotationAngle
                zRotationAngleLambdaCorrection = zRotationAngle
            Case LAMBDA_DESIRED_TYPE
                zoomAxisLambdaDesired = zoomAxis
                zoomFrameLambdaDesired = zoomFrame
                xRotationAngleLambdaDesired = xRotationAngle
                yRotationAngleLambdaDesired = yRotationAngle
                zRotationAngleLambdaDesired = zRotationAngle
            Case GRAPH_TYPE
                zoomAxisGraph = zoomAxis
                zoomFrameGraph = zoomFrame
                xRotationAngleGraph = xRotationAngle
                yRotationAngleGraph = yRotationAngle
                zRotationAngleGraph = zRotationAngle
            Case Else : Debug.Print("Fix this")
        End Select

    End Sub

    ''' <summary>
    ''' Clips the borderless form to a rounded rectangle. Each corner arc has a 45-pixel bounding
    ''' box, so the corner radius is 22.5. It reads the outer Width and Height, so it must run after
    ''' LoadTheData resizes the form. A new Region is built on every call.
    ''' </summary>
    Private Sub drawBoundry()
        Dim borderPixels As Integer = 45

        Dim x1 As Integer
        Dim y1 As Integer

        x1 = Me.Width
        y1 = Me.Height
        mypath.Reset()
        mypath.StartFigure()

        ' Top
        mypath.AddLine(borderPixels, 0, x1 - borderPixels, 0)
        ' GDI+ measures angles clockwise from the positive x axis, so a start of -90 with a sweep
        ' of 90 turns the top edge into the right edge.
        mypath.AddArc(x1 - borderPixels, 0, borderPixels, borderPixels, -90.0!, 90.0!)


        ' Right
        mypath.AddLine(x1, borderPixels, x1, y1 - borderPixels)
        mypath.AddArc(x1 - borderPixels, y1 - borderPixels, borderPixels, borderPixels, 0.0!, 90.0!)

        ' Bottom
        mypath.AddLine(x1 - borderPixels, y1, borderPixels, y1)
        mypath.AddArc(0, y1 - borderPixels, borderPixels, borderPixels, 90.0!, 90.0!)

        ' Left
        mypath.AddLine(0, y1 - borderPixels, 0, borderPixels)
        mypath.AddArc(0, 0, borderPixels, borderPixels, 180.0!, 90.0!)

        mypath.CloseFigure()

        ' Display it.
        Me.Region = New Region(mypath)

    End Sub

    ''' <summary>
    ''' Allocates the per-point arrays, sets the default view, replaces it with the saved view for
    ''' this type, then builds the first picture.
    ''' </summary>
    Private Sub frm3dPlot_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i, j As Int32
        Dim trans(4, 4) As Single

        ReDim centerPoint.Coord(3)                'These dims are one higher
        ReDim centerPoint.Trans(3)
        For i = 0 To 3
            ReDim Axes(i).Coord(3)
            ReDim Axes(i).Trans(3)              'The dimensions are one higher
        Next i

        ' Points is sized once, from the table dimensions. Later LoadTheData calls write into it
        ' without resizing, so no table plotted here may be larger than this.
        iMax = arrayData.rpmPoints
        jMax = arrayData.loadPoints

        ReDim Points(iMax, jMax)                'The dimensions are one higher than the data

        For i = 0 To iMax
            For j = 0 To jMax
                ReDim Points(i, j).Coord(3)
                ReDim Points(i, j).Trans(3)
            Next
        Next

        MenuZoomIn.ShortcutKeyDisplayString = "+"
        MenuZoomOut.ShortcutKeyDisplayString = "-"
        MenuDecreaseSize.ShortcutKeyDisplayString = "Page Up"
        MenuIncreaseSize.ShortcutKeyDisplayString = "Page Down"

        Me.DoubleBuffered = True
        Me.BackColor = Color.Black
        Me.ForeColor = Color.White

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
        Label1.ForeColor = Color.White
        Label2.ForeColor = Color.Green
        Label3.ForeColor = Color.Cyan
        Label4.ForeColor = Color.White

        Me.Width = InitialHeigthWidth * zoomFrame
        Me.Height = InitialHeigthWidth * zoomFrame

        ' Default tilt of 235 degrees, about 4.10 radians, and a spin of -20 degrees. The saved
        ' per-type values below replace these for every known type.
        xRotationAngle = 235.0 * 3.14159 / 180.0
        yRotationAngle = 0
        zRotationAngle = -20.0 * 3.14159 / 180.0
        zoomAxis = 1
        zoomFrame = 1

        Select Case dataTypeFlag
            Case FUEL_TYPE
                zoomAxis = zoomAxisFuel
                zoomFrame = zoomFrameFuel
                xRotationAngle = xRotationAngleFuel
                yRotationAngle = yRotationAngleFuel
                zRotationAngle = zRotationAngleFuel
            Case IGNITION_TYPE
                zoomAxis = zoomAxisIgnition
                zoomFrame = zoomFrameIgnition
                xRotationAngle = xRotationAngleIgnition
                yRotationAngle = yRotationAngleIgnition
                zRotationAngle = zRotationAngleIgnition
            Case LAMBDA_CORRECTION_TYPE
                zoomAxis = zoomAxisLambdaCorrection
                zoomFrame = zoomFrameLambdaCorrection
                xRotationAngle = xRotationAngleLambdaCorrection
                yRotationAngle = yRotationAngleLambdaCorrection
                zRotationAngle = zRotationAngleLambdaCorrection
            Case LAMBDA_DESIRED_TYPE
                zoomAxis = zoomAxisLambdaDesired
                zoomFrame = zoomFrameLambdaDesired
                xRotationAngle = xRotationAngleLambdaDesired
                yRotationAngle = yRotationAngleLambdaDesired
                zRotationAngle = zRotationAngleLambdaDesired
            Case GRAPH_TYPE
                zoomAxis = zoomAxisGraph
                zoomFrame = zoomFrameGraph
                xRotationAngle = xRotationAngleGraph
                yRotationAngle = yRotationAngleGraph
                zRotationAngle = zRotationAngleGraph
            Case Else : Debug.Print("Fix this 1")
        End Select

        ' Placeholder ranges; LoadTheData recomputes both during DrawSurface.
        xMax = 500
        yMax = 500

        Me.DoubleBuffered = True
        DrawSurface()

    End Sub

    ''' <summary>
    ''' Paints from the Trans values left by the last DrawSurface. Only their x and y are used, so
    ''' the view is a plain projection that ignores depth. The drawing order is wire lines, data
    ''' dots, axes and legend, the red lookup cross, then a blue ring on the selected grid cell.
    ''' Pens are created and released on every paint.
    ''' </summary>
    Private Sub DrawCurrentSurface(ByVal e As System.Drawing.Graphics)
        Dim i, j As Integer
        Dim mybrush As Brush

        Dim penRed As New Pen(Color.Red, 3)
        Dim penGreen As New Pen(Color.Green, 2)
        Dim penCyan As New Pen(Color.Cyan, 2)
        Dim penBlue As New Pen(Color.Blue, 3)
        Dim penSurface As Pen

        Dim myPoints1(1) As Point

        ' Table types draw an orange wire; GRAPH_TYPE plots draw a yellow one.
        Select Case dataTypeFlag
            Case FUEL_TYPE, IGNITION_TYPE, LAMBDA_DESIRED_TYPE, LAMBDA_CORRECTION_TYPE
                penSurface = New Pen(Color.DarkOrange, 1)
            Case Else
                penSurface = New Pen(Color.Yellow, 1)
        End Select

        Dim maxPoint As Single
        Dim x1, y1, x2, y2 As Single
        'Draw the surface

        For i = 1 To iMax
            For j = 0 To jMax
                x1 = Points(i - 1, j).Trans(0)
                y1 = Points(i - 1, j).Trans(1)
                x2 = Points(i, j).Trans(0)
                y2 = Points(i, j).Trans(1)
                e.DrawLine(penSurface, x1, y1, x2, y2)
            Next j
        Next i

        ' Lines join each node to its neighbour at j - 1, which completes the mesh.
        For i = 0 To iMax
            For j = 1 To jMax
                x1 = Points(i, j - 1).Trans(0)
                y1 = Points(i, j - 1).Trans(1)
                x2 = Points(i, j).Trans(0)
                y2 = Points(i, j).Trans(1)
                e.DrawLine(penSurface, x1, y1, x2, y2)
            Next j
        Next i

        ' Dot radius grows with both zooms. At 1 and 1 it is 3 pixels; after two zoom-in steps it
        ' is about 3.63.
        maxPoint = zoomAxis * zoomFrame * 3        'max size of data points

        'now the points

        For i = 0 To iMax
            For j = 0 To jMax
                x1 = Points(i, j).Trans(0)
                y1 = Points(i, j).Trans(1)
                ' Each dot takes the back colour of the matching grid cell while that grid is
                ' shown, and the stored table colour otherwise. The DataGridView indexer takes the
                ' column first, so i is the column and the load row is flipped as in LoadTheData.
                ' Lambda correction dots use the fuel grid and fuel colours. GRAPH_TYPE plots draw
                ' no dots.
                Select Case dataTypeFlag
                    Case FUEL_TYPE
                        If garraLio.frmMain.frmFuelGrid.Visible Then
                            mybrush = New SolidBrush(garraLio.frmMain.frmFuelGrid.Grid(i, LOAD_INDEX_MAX - j).Style.BackColor())
                        Else
                            mybrush = New SolidBrush(arrayData.fuel.backgroundColor(i, LOAD_INDEX_MAX - j))
                        End If
                        e.FillEllipse(mybrush, x1 - maxPoint, y1 - maxPoint, 2.0! * maxPoint, 2.0! * maxPoint)

                    Case IGNITION_TYPE
                        If garraLio.frmMain.frmIgnitionGrid.Visible Then
                            mybrush = New SolidBrush(garraLio.frmMain.frmIgnitionGrid.Grid(i, LOAD_INDEX_MAX - j).Style.BackColor())
                        Else
                            mybrush = New SolidBrush(arrayData.ignition.backgroundColor(i, LOAD_INDEX_MAX - j))
                        End If
                        e.FillEllipse(mybrush, x1 - maxPoint, y1 - maxPoint, 2.0! * maxPoint, 2.0! * maxPoint)

                    Case LAMBDA_DESIRED_TYPE
                        If garraLio.frmMain.frmDesiredLambdaGrid.Visible Then
                            mybrush = New SolidBrush(garraLio.frmMain.frmDesiredLambdaGrid.Grid(i, LOAD_INDEX_MAX - j).Style.BackColor)
                        Else
                            mybrush = New SolidBrush(arrayData.desiredLambda.backgroundColor(i, LOAD_INDEX_MAX - j))

                        End If
                        e.FillEllipse(mybrush, x1 - maxPoint, y1 - maxPoint, 2.0! * maxPoint, 2.0! * maxPoint)

                    Case LAMBDA_CORRECTION_TYPE
                        If garraLio.frmMain.frmFuelGrid.Visible Then
                            mybrush = New SolidBrush(garraLio.frmMain.frmFuelGrid.Grid(i, LOAD_INDEX_MAX - j).Style.BackColor())
                        Else
                            mybrush = New SolidBrush(arrayData.fuel.backgroundColor(i, LOAD_INDEX_MAX - j))

                        End If
                        e.FillEllipse(mybrush, x1 - maxPoint, y1 - maxPoint, 2.0! * maxPoint, 2.0! * maxPoint)
                End Select
                ' The brush is reset to Nothing after each node, so a type that creates no brush
                ' never disposes one twice.
                If mybrush IsNot Nothing Then mybrush.Dispose()
                mybrush = Nothing
            Next j
        Next i

        x1 = xTranslation - 10.0!
        y1 = yTranslation - 10.0!
        x2 = 20
        y2 = 20

        'Label X,Y,Z Axes
        e.DrawLine(penGreen, Axes(0).Trans(0), Axes(0).Trans(1), Axes(1).Trans(0), Axes(1).Trans(1))
        e.DrawLine(penCyan, Axes(0).Trans(0), Axes(0).Trans(1), Axes(2).Trans(0), Axes(2).Trans(1))

        Dim myString As String
        Dim myStringLen As SizeF

        ' Legend positions are recomputed on every paint from the measured text. The cyan sample
        ' and Label3 sit left of centre; the green sample and Label2 sit right of centre, 40
        ' pixels above the bottom.
        myString = Label3.Text
        myStringLen = e.MeasureString(myString, Label3.Font)
        x1 = Me.ClientRectangle.Width / 2 - myStringLen.Width - 40
        y1 = Me.ClientRectangle.Height - 40
        e.DrawLine(penCyan, x1, y1, x1 + 20, y1)
        Label3.Location = New Point(x1 + 30, y1 - myStringLen.Height / 2)

        myString = Label2.Text
        myStringLen = e.MeasureString(myString, Label2.Font)
        x1 = Me.ClientRectangle.Width / 2 + 10
        y1 = Me.ClientRectangle.Height - 40
        e.DrawLine(penGreen, x1, y1, x1 + 20, y1)
        Label2.Location = New Point(x1 + 30, y1 - myStringLen.Height / 2)

        myString = Label4.Text
        myStringLen = e.MeasureString(myString, Label4.Font)
        ' Label4 is centred near the bottom and Label1 at the top.
        x1 = (Me.ClientRectangle.Width - myStringLen.Width) / 2
        y1 = Me.ClientRectangle.Height - 30
        Label4.Location = New Point(x1, y1)

        myString = Label1.Text
        myStringLen = e.MeasureString(myString, Label1.Font)
        x1 = (Me.ClientRectangle.Width - myStringLen.Width) / 2
        y1 = 5
        Label1.Location = New Point(x1, y1)

        ' A red cross joins the four nodes around the live table lookup, with diagonals from
        ' (rpm1, load1) to (rpm2, load2) and from (rpm2, load1) to (rpm1, load2). The load index
        ' is flipped like the table data. The lookup indices must lie inside Points.
        Select Case dataTypeFlag
            Case FUEL_TYPE, IGNITION_TYPE, LAMBDA_DESIRED_TYPE, LAMBDA_CORRECTION_TYPE
                x1 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(0)
                y1 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(1)
                x2 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(0)
                y2 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(1)
                e.DrawLine(penRed, x1, y1, x2, y2)
                x1 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(0)
                y1 = Points(realTimeData.lookupRpm2, LOAD_INDEX_MAX - realTimeData.lookupLoad1).Trans(1)
                x2 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(0)
                y2 = Points(realTimeData.lookupRpm1, LOAD_INDEX_MAX - realTimeData.lookupLoad2).Trans(1)
                e.DrawLine(penRed, x1, y1, x2, y2)
        End Select

        Dim pointCount As Integer
        Dim Rindex As Integer
        Dim Cindex As Integer

        ' A blue ring marks the first selected cell of the visible grid. The column index becomes
        ' i, and the row becomes LOAD_INDEX_MAX - row, so row 0 maps to j = LOAD_INDEX_MAX.
        Select Case dataTypeFlag
            Case FUEL_TYPE
                If garraLio.frmMain.frmFuelGrid.Visible Then
                    pointCount = garraLio.frmMain.frmFuelGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If pointCount > 0 Then
                        Rindex = LOAD_INDEX_MAX - garraLio.frmMain.frmFuelGrid.Grid.SelectedCells(0).RowIndex
                        Cindex = garraLio.frmMain.frmFuelGrid.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(Cindex, Rindex).Trans(0)
                        y1 = Points(Cindex, Rindex).Trans(1)
                        e.DrawEllipse(penBlue, x1 - 5.0!, y1 - 5.0!, 10.0!, 10.0!)
                    End If
                End If

            Case IGNITION_TYPE
                If garraLio.frmMain.frmIgnitionGrid.Visible Then
                    pointCount = garraLio.frmMain.frmIgnitionGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If pointCount > 0 Then
                        Rindex = LOAD_INDEX_MAX - garraLio.frmMain.frmIgnitionGrid.Grid.SelectedCells(0).RowIndex
                        Cindex = garraLio.frmMain.frmIgnitionGrid.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(Cindex, Rindex).Trans(0)
                        y1 = Points(Cindex, Rindex).Trans(1)
                        e.DrawEllipse(penBlue, x1 - 5.0!, y1 - 5.0!, 10.0!, 10.0!)
                    End If

                End If

            Case LAMBDA_DESIRED_TYPE

                If garraLio.frmMain.frmDesiredLambdaGrid.Visible Then
                    pointCount = garraLio.frmMain.frmDesiredLambdaGrid.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If pointCount > 0 Then
                        Rindex = LOAD_INDEX_MAX - garraLio.frmMain.frmDesiredLambdaGrid.Grid.SelectedCells(0).RowIndex
                        Cindex = garraLio.frmMain.frmDesiredLambdaGrid.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(Cindex, Rindex).Trans(0)
                        y1 = Points(Cindex, Rindex).Trans(1)
                        e.DrawEllipse(penBlue, x1 - 5.0!, y1 - 5.0!, 10.0!, 10.0!)
                    End If
                End If

            ' Lambda correction selection comes from frmLambdaArray rather than from the main
            ' form's grids.
            Case LAMBDA_CORRECTION_TYPE
                If frmLambdaArray.Visible Then
                    pointCount = frmLambdaArray.Grid.GetCellCount(DataGridViewElementStates.Selected)
                    If pointCount > 0 Then
                        Rindex = LOAD_INDEX_MAX - frmLambdaArray.Grid.SelectedCells(0).RowIndex
                        Cindex = frmLambdaArray.Grid.SelectedCells(0).ColumnIndex
                        x1 = Points(Cindex, Rindex).Trans(0)
                        y1 = Points(Cindex, Rindex).Trans(1)
                        e.DrawEllipse(penBlue, x1 - 5.0!, y1 - 5.0!, 10.0!, 10.0!)
                    End If
                End If
            Case GRAPH_TYPE

            Case Else : Debug.Print("fix this")
        End Select

        penRed.Dispose()
        penGreen.Dispose()
        penCyan.Dispose()
        penBlue.Dispose()
        penSurface.Dispose()

    End Sub





    ''' <summary>
    ''' Public entry for other forms after table data changes: rebuilds the geometry and repaints at
    ''' once.
    ''' </summary>
    Public Sub reDrawSurface()

        DrawSurface()
        Me.Refresh()
    End Sub


    Private Sub MenuClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same effect as the plus key.
    ''' </summary>
    Private Sub MenuZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuZoomIn.Click

        zoomAxis = zoomAxis * ZoomAxisFactor
        DrawSurface()
        Me.Refresh()

    End Sub

    Private Sub MenuZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuZoomOut.Click

        zoomAxis = zoomAxis / ZoomAxisFactor
        DrawSurface()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Grows the form by 5 percent; LoadTheData applies the new size during DrawSurface.
    ''' </summary>
    Private Sub MenuIncreaseSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuIncreaseSize.Click

        zoomFrame = zoomFrame * ZoomFrameFactor
        DrawSurface()
        Me.Refresh()

    End Sub

    Private Sub MenuDecreaseSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuDecreaseSize.Click

        zoomFrame = zoomFrame / ZoomFrameFactor
        DrawSurface()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' typeFlag fixes dataTypeFlag for the life of the window. Calling setupLables here sets
    ''' WindowNumber before SetupWindow needs it. The label texts set afterwards stay until
    ''' DrawSurface calls setupLables again, which for the table types happens in Load.
    ''' </summary>
    Sub New(ByVal typeFlag As Byte)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        dataTypeFlag = typeFlag

        Label2.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        Label3.Font = New Font("Arial", fontSize10, FontStyle.Regular)
        Label4.Text = "Arrow keys to rotate view." & vbCrLf & "Right click for options."
        Label4.Font = New Font("Arial", fontSize8, FontStyle.Regular)

        setupLables()

        frmMoveFlag = False

        Label2.Text = ""
        Label3.Text = ""
        Label1.Font = New Font("Arial", fontSize8, FontStyle.Regular)
        Label1.Text = "This window plots 3D parameters" & vbCrLf & _
            "that are selected. These include:" & vbCrLf & _
            "PWM Tables" & vbCrLf & _
            "Air Temp Compensation - Fuel" & vbCrLf & _
            "Air Temperarure Compensation - Ignition" & vbCrLf & _
            "Coolant Temperature Compensation - Fuel" & vbCrLf & _
            "Coolant Temperature Compensation - Ignition"

    End Sub

    ''' <summary>
    ''' Sets the title, axis names and WindowNumber for the plot type. It runs on every DrawSurface.
    ''' Label2 names the x axis (green) and Label3 the y axis (cyan). GRAPH_TYPE reads the global
    ''' windowWithFocus on each call, as LoadTheData does, so the title and data follow whichever
    ''' table window that global names at redraw time.
    ''' </summary>
    Sub setupLables()
        Dim i As Integer

        Select Case dataTypeFlag
            Case FUEL_TYPE
                SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                Label1.Text = "Fuel Table"
                WindowNumber = frm3dFuelPlotWindowNumber
                Label2.Text = "RPM"
                Label3.Text = "Load"
            Case IGNITION_TYPE
                SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                Label1.Text = "Ignition Table"
                WindowNumber = frm3dIgnitionPlotWindowNumber
                Label2.Text = "RPM"
                Label3.Text = "Load"
            Case LAMBDA_CORRECTION_TYPE
                SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                Label1.Text = "Long Term Factor Table"
                WindowNumber = frm3dLambdaCorrectionWindowNumber
                Label2.Text = "RPM"
                Label3.Text = "Load"
            Case LAMBDA_DESIRED_TYPE
                SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                Label1.Text = "Target Lambda Table"
                WindowNumber = frm3dLambdaDesiredWindowNumber
                Label2.Text = "RPM"
                Label3.Text = "Load"
            Case GRAPH_TYPE
                ' All graph kinds share the frm3dGraphWindowNumber slot in saveWindow, so they also share one
                ' saved position.
                WindowNumber = frm3dGraphWindowNumber
                Select Case windowWithFocus
                    Case frmPwm0WindowNumber To frmPwm7WindowNumber
                        i = windowWithFocus - frmPwm0WindowNumber
                        SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                        ' The + is evaluated before &, so i = 0 gives "PWM Table #1".
                        Label1.Text = "PWM Table #" & i + 1
                        ' The x axis is named from yType because LoadTheData plots the PWM yArray
                        ' along x.
                        Label2.Text = pwmTypeArray(engineData.pwm(i).yType)
                        Label3.Text = pwmTypeArray(engineData.pwm(i).xType)
                    Case frmCompA0WindowNumber
                        SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                        Label1.Text = "Air Temp Comp Fuel"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                    Case frmCompA1WindowNumber
                        SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                        Label1.Text = "Coolant Temp Comp Fuel"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                    Case frmCompA2WindowNumber
                        SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                        Label1.Text = "Air Temp Comp Ign"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                    Case frmCompA3WindowNumber
                        SetLabel1Font(New Font("Arial", fontSize12, FontStyle.Regular))
                        Label1.Text = "Coolant Temp Comp Ign"
                        Label3.Text = "Load"
                        Label2.Text = "Temp"
                End Select
            ' For an unknown type, WindowNumber keeps its earlier value, which is 0 if it was
            ' never set.
            Case Else : MsgBox("unknown frm3dPlot type")

        End Select
    End Sub

    ''' <summary>
    ''' Swaps Label1's font without leaking one each redraw. If the label did not keep the new
    ''' object, that object is released. Otherwise the old font is released, unless it is the form's
    ''' own font, which the label may be sharing.
    ''' </summary>
    Private Sub SetLabel1Font(ByVal newFont As Font)
        Dim oldFont As Font = Label1.Font
        Label1.Font = newFont
        If Label1.Font IsNot newFont Then
            newFont.Dispose()
        ElseIf oldFont IsNot Me.Font Then
            oldFont.Dispose()
        End If
    End Sub


    ''' <summary>
    ''' Debug output of a 4x4 matrix, one row per line with two decimals.
    ''' </summary>
    Private Sub DumpMatrix(ByVal t As Double(,))
        Dim i, j As Int16
        Dim tmpStr As String


        For i = 0 To 3
            tmpStr = " "
            For j = 0 To 3
                tmpStr = tmpStr & t(i, j).ToString("F2") & " "
            Next j
            Debug.Print(tmpStr)
        Next i
        Debug.Print(" ")

    End Sub

    ''' <summary>
    ''' Debug output of one point, showing each world coordinate beside its transformed value.
    ''' </summary>
    Private Sub DumpPoint(ByVal x As Point3D)
        Dim tmpStr As String

        tmpStr = " x " & x.Coord(0).ToString("F2") & " " & x.Trans(0).ToString("F2")
        Debug.Print(tmpStr)
        tmpStr = " y " & x.Coord(1).ToString("F2") & " " & x.Trans(1).ToString("F2")
        Debug.Print(tmpStr)
        tmpStr = " z " & x.Coord(2).ToString("F2") & " " & x.Trans(2).ToString("F2")
        Debug.Print(tmpStr)
        tmpStr = " s " & x.Coord(3).ToString("F2") & " " & x.Trans(3).ToString("F2")
        Debug.Print(tmpStr)
    End Sub

    Private Sub DumpText(ByVal tmpStr As String)
        Debug.Print(tmpStr)
    End Sub

    ''' <summary>
    ''' Starts a drag. PointToScreen adds the client origin, which equals Left and Top on this
    ''' borderless form, so pointClicked ends up as the grab point relative to the form, e.g. (50,
    ''' 20).
    ''' </summary>
    Private Sub frm3dPlot_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        frmMoveFlag = True
        pointClicked = Me.PointToScreen(New Point(e.X - Me.Left, e.Y - Me.Top))
    End Sub

    ''' <summary>
    ''' Moves the form so the grab point stays under the cursor. With a grab at (50, 20) and the
    ''' mouse now at (60, 25) in form coordinates, P is Location plus (10, 5).
    ''' </summary>
    Private Sub frm3dPlot_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        Dim P As Point

        If frmMoveFlag Then
            P = Me.PointToScreen(New Point(e.X - pointClicked.X, e.Y - pointClicked.Y))
            ' Location is assigned only when it changes, which avoids moving the form when it has
            ' not moved.
            If (Location.X <> P.X) Or (Location.Y <> P.Y) Then
                Location = P
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ends the drag and records the new position.
    ''' </summary>
    Private Sub frm3dPlot_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        frmMoveFlag = False
        SaveFormPosition()
    End Sub

    ''' <summary>
    ''' Painting never recomputes geometry; it draws what the last DrawSurface stored.
    ''' </summary>
    Private Sub frm3dPlot_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        DrawCurrentSurface(e.Graphics)

    End Sub
    ''' <summary>
    ''' Shows the window and marks it open. Top and Left are restored before the saved state is
    ''' applied, so a window saved as Normal reappears where it was. The saved width and height are
    ''' not applied here; LoadTheData sizes the form from zoomFrame.
    ''' </summary>
    Public Sub SetupWindow()

        Me.Visible = True
        saveWindow(WindowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(WindowNumber).top
            Me.Left = saveWindow(WindowNumber).left
        End If
        Me.WindowState = saveWindow(WindowNumber).windowState
    End Sub

    ''' <summary>
    ''' Records the position only in the Normal state, so minimized or maximized coordinates never
    ''' replace the saved ones.
    ''' </summary>
    Public Sub SaveFormPosition()

        If Me.WindowState = FormWindowState.Normal Then
            saveWindow(WindowNumber).top = Me.Top
            saveWindow(WindowNumber).left = Me.Left
            saveWindow(WindowNumber).width = Me.Width
            saveWindow(WindowNumber).height = Me.Height
        End If
    End Sub

    Private Sub frm3dPlot_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
    End Sub


    ''' <summary>
    ''' Only a close by the user clears the open flag, so closes for other reasons still record the
    ''' window as open. The state is saved in every case. When overrideDisposeFlag is set, the close
    ''' is cancelled and the form is only hidden, which keeps the instance and its view.
    ''' </summary>
    Private Sub frm3dPlot_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(WindowNumber).open = False
        End If

        saveWindow(WindowNumber).windowState = Me.WindowState
        If overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

End Class
