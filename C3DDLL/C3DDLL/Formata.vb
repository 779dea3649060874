Option Explicit On
Imports System.Globalization
Imports Autodesk.AECC.Interop.Land

Namespace C3DDLL
''' <summary>
''' Turns distances, angles, directions and grades into report text following the drawing's
''' ambient settings. Decimals are always written with ".", which the callers replace by the
''' user's separator.
''' </summary>
Public Module Formata

    ''' <summary>Rounds to the number of decimals given: normally, always up, or by truncation.</summary>
    Public Function RoundDouble(ByVal valor As Double, ByVal precisao As Integer, ByVal arredondamento As AeccRoundingType) As Double
        ' fator is 10^precisao, so the up and truncate branches can work on whole steps of the
        ' last kept decimal.
        Dim fator As Double = Math.Pow(10, precisao)
        Select Case arredondamento
            Case AeccRoundingType.aeccRoundingUp
                ' Rounds the magnitude up, then restores the sign. For example, -1.231 at
                ' precision 2 gives 123.1 steps, ceiling 124, so the result is -1.24. The 1e-9
                ' subtracted keeps a value already on a step, such as 120.00000000000001 steps,
                ' from jumping to 121.
                Return Math.Sign(valor) * Math.Ceiling(Math.Abs(valor) * fator - 0.000000001) / fator
            Case AeccRoundingType.aeccRoundingTruncate
                ' The tiny nudge toward the value's sign keeps results like 0.29 × 100 =
                ' 28.999999999999996 from truncating to 28. With it they truncate to 29 as
                ' intended.
                Return Math.Truncate(valor * fator + Math.Sign(valor) * 0.000000001) / fator
            Case Else
                ' Halves go away from zero, so 2.5 at precision 0 gives 3 and -2.5 gives -3.
                ' Math.Round throws for a precision outside 0 to 15.
                Return Math.Round(valor, precisao, MidpointRounding.AwayFromZero)
        End Select
    End Function

    ''' <summary>Brings an angle in radians into [0, 2π).</summary>
    Public Function AdjustAngle2PI(ByVal angulo As Double) As Double
        ' VB's Mod keeps the dividend's sign, so a negative angle stays negative here. For
        ' example, -π/2 stays -π/2 and the next line lifts it to 3π/2.
        angulo = angulo Mod (2 * Math.PI)
        If angulo < 0 Then angulo = angulo + 2 * Math.PI
        Return angulo
    End Function

    Private Function Numero(ByVal valor As Double, ByVal precisao As Integer) As String
        ' The fixed-point format always shows exactly the requested decimals, with "." from the
        ' invariant culture. A negative precision is treated as 0.
        Return valor.ToString("F" & Math.Max(precisao, 0), CultureInfo.InvariantCulture)
    End Function

    Private Function Sinal(ByVal valor As Double, ByVal sinalTipo As AeccSignType) As Double
        ' Only the always-positive sign type changes the value. Every other sign type passes it
        ' through unchanged.
        If sinalTipo = AeccSignType.aeccSignAlwaysPositive Then Return Math.Abs(valor)
        Return valor
    End Function

    ''' <summary>A distance with its precision; semUnidade leaves off the unit's symbol.</summary>
    Public Function FormatDistance(ByVal distancia As Double, ByVal unidade As AeccCoordinateUnitType, ByVal precisao As Integer,
                                   ByVal arredondamento As AeccRoundingType, ByVal sinalTipo As AeccSignType, ByVal semUnidade As Boolean) As String
        ' The same precision drives both the rounding and the format, so the text never shows more
        ' or fewer decimals than were rounded.
        Dim texto As String = Numero(RoundDouble(Sinal(distancia, sinalTipo), precisao, arredondamento), precisao)
        If semUnidade Then Return texto
        ' A foot unit gets "'", and every other unit gets "m".
        Return texto & If(unidade = AeccCoordinateUnitType.aeccCoordinateUnitFoot, "'", "m")
    End Function

    ''' <summary>
    ''' An angle given in radians. In degrees-minutes-seconds the precision counts the digits after
    ''' the degrees: 2 gives minutes, 4 seconds, and 6 seconds with two decimals (12°34'56.78").
    ''' </summary>
    Public Function FormatAngle(ByVal angulo As Double, ByVal unidade As AeccAngleUnitType, ByVal precisao As Integer,
                                ByVal arredondamento As AeccRoundingType, ByVal formato As AeccFormatType, ByVal sinalTipo As AeccSignType) As String
        angulo = Sinal(angulo, sinalTipo)
        If formato = AeccFormatType.aeccFormatDegreeMinuteSecond Then
            Dim menos As String = If(angulo < 0, "-", "")
            ' The angle is split on its magnitude in arcseconds, with the minus sign kept apart in
            ' menos.
            Dim segundosTotal As Double = Math.Abs(angulo) * 180 / Math.PI * 3600
            Select Case precisao
                Case Is < 2
                    Return menos & Numero(RoundDouble(segundosTotal / 3600, 0, arredondamento), 0) & "°"
                Case 2, 3
                    ' Rounding the total minutes lets carries reach the degrees. For example,
                    ' 12°59.7' is 779.7 minutes, which rounds to 780 and prints as 13°00'.
                    Dim minutosTotal As Double = RoundDouble(segundosTotal / 60, 0, arredondamento)
                    Return menos & Math.Floor(minutosTotal / 60) & "°" & (minutosTotal Mod 60).ToString("00") & "'"
                Case Else
                    ' casas is the number of decimals on the seconds: 0 for precision 4, 1 for 5,
                    ' 2 for 6.
                    Dim casas As Integer = precisao - 4
                    ' Rounding the total seconds before splitting makes 59.999" carry into the
                    ' minutes instead of printing as 60".
                    segundosTotal = RoundDouble(segundosTotal, casas, arredondamento)
                    ' The 1e-10 guards against a quotient landing just below a whole number. For
                    ' example, 45296.78 s gives 12°, then 34', then 56.78".
                    Dim graus As Double = Math.Floor(segundosTotal / 3600 + 0.0000000001)
                    Dim minutos As Double = Math.Floor((segundosTotal - graus * 3600) / 60 + 0.0000000001)
                    ' Clamping to 0 stops a tiny negative remainder, left by the guards, from
                    ' printing as "-00".
                    Dim segundos As Double = Math.Max(segundosTotal - graus * 3600 - minutos * 60, 0)
                    Return menos & graus & "°" & minutos.ToString("00") & "'" &
                        segundos.ToString(If(casas > 0, "00." & New String("0"c, casas), "00"), CultureInfo.InvariantCulture) & """"
            End Select
        End If
        ' Outside degrees-minutes-seconds the unit decides the result. A grad unit scales by
        ' 200/π, so π/2 gives 100g, and any unit other than radian or grad is shown in degrees.
        Select Case unidade
            Case AeccAngleUnitType.aeccAngleUnitRadian
                Return Numero(RoundDouble(angulo, precisao, arredondamento), precisao)
            Case AeccAngleUnitType.aeccAngleUnitGrad
                Return Numero(RoundDouble(angulo * 200 / Math.PI, precisao, arredondamento), precisao) & "g"
            Case Else
                Return Numero(RoundDouble(angulo * 180 / Math.PI, precisao, arredondamento), precisao) & "°"
        End Select
    End Function

    ''' <summary>
    ''' A direction given as an azimuth from north in radians: as a north or south azimuth, or as a
    ''' bearing such as N 12°34'56" E.
    ''' </summary>
    Public Function FormatDirection(ByVal direcao As Double, ByVal unidade As AeccAngleUnitType, ByVal precisao As Integer,
                                    ByVal arredondamento As AeccRoundingType, ByVal formato As AeccFormatType, ByVal tipoDirecao As AeccDirectionType,
                                    ByVal capitalizacao As AeccCapitalizationType, ByVal sinalTipo As AeccSignType,
                                    ByVal medicao As AeccDirectionMeasurementType, ByVal quadrante As AeccBearingQuadrantType) As String
        direcao = AdjustAngle2PI(direcao)
        Select Case medicao
            Case AeccDirectionMeasurementType.aeccDirectionMeasurementAzimuthSouth
                ' A south azimuth is the north one turned by π. For example, 30° becomes 210°.
                Return FormatAngle(AdjustAngle2PI(direcao + Math.PI), unidade, precisao, arredondamento, formato, sinalTipo)
            Case AeccDirectionMeasurementType.aeccDirectionMeasurementBearing
                ' Both boundaries count as north, and π counts as east. So 270° gives N 90° W, and
                ' 180° gives S 0° E.
                Dim norte As Boolean = direcao <= Math.PI / 2 OrElse direcao >= 3 * Math.PI / 2
                Dim leste As Boolean = direcao <= Math.PI
                ' rumo is the acute angle from the N or S axis. For example, 200° falls in the
                ' south-west quadrant and gives S 20° W.
                Dim rumo As Double = If(norte, If(leste, direcao, 2 * Math.PI - direcao), If(leste, Math.PI - direcao, direcao - Math.PI))
                Dim nomes() As String = If(tipoDirecao = AeccDirectionType.aeccDirectionLongName,
                                           New String() {"North", "South", "East", "West"}, New String() {"N", "S", "E", "W"})
                Dim texto As String = nomes(If(norte, 0, 1)) & " " & FormatAngle(rumo, unidade, precisao, arredondamento, formato, sinalTipo) & " " & nomes(If(leste, 2, 3))
                ' Only the lower-case setting alters the text. Any other capitalization keeps the
                ' names as listed.
                Return If(capitalizacao = AeccCapitalizationType.aeccCapitalizationLowerCase, texto.ToLower(), texto)
            Case Else
                ' Any other measurement type is formatted as a plain north azimuth already in [0,
                ' 2π).
                Return FormatAngle(direcao, unidade, precisao, arredondamento, formato, sinalTipo)
        End Select
    End Function

    ''' <summary>A grade given as rise over run, as a percentage or as a decimal.</summary>
    Public Function FormatGrade(ByVal rampa As Double, ByVal formato As AeccGradeSlopeFormatType, ByVal precisao As Integer,
                                ByVal arredondamento As AeccRoundingType, ByVal sinalTipo As AeccSignType) As String
        rampa = Sinal(rampa, sinalTipo)
        If formato = AeccGradeSlopeFormatType.aeccGradeSlopeFormatPercent Then
            ' A percentage scales rise over run by 100 before rounding. For example, 0.025 at
            ' precision 2 gives "2.50%".
            Return Numero(RoundDouble(rampa * 100, precisao, arredondamento), precisao) & "%"
        End If
        Return Numero(RoundDouble(rampa, precisao, arredondamento), precisao)
    End Function

End Module
End Namespace
