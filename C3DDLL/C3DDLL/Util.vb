' Turns raw alignment distances into "count+offset" station text and back. The four formataEstaca
' functions read the alignment's StationIndexIncrement and use pegaInteiro to take the whole
' number of increments. They format the remainder to three decimals, left-pad it with
' verificaFormatacao, and join the two parts with "+". valorEstaca does the reverse: it parses
' such text and returns count times increment plus offset. The module fields are created on first
' use and shared by every caller.
Option Explicit On

Namespace C3DDLL
Module Util

    Public Const MAX_STRING_LENGTH = 256
    ''' <summary>
    ''' These are created once when the module is first touched, and the same instances are then
    ''' used by all callers.
    ''' </summary>
    Public oSentinelKey As New SentinelKey
    Public oSentinelKeysLicenSe As New SentinelKeysLicense
    Public oFeatureInfo As New SentinelKey.FeatureInfo
    ''' <summary>
    ''' A VB array bound of MAX_STRING_LENGTH gives 257 elements, indices 0 to 256.
    ''' </summary>
    Dim readStringValue(MAX_STRING_LENGTH) As Byte
    Dim stringLen As Integer = 48
    ''' <summary>
    ''' Both separators hold a comma. They are public and writable, so a change made by one caller
    ''' is seen by all.
    ''' </summary>
    Public separadorVirgula As String = ","
    Public separadorPonto As String = ","

    ''' <summary>
    ''' Reads exactly the first MAX_STRING_LENGTH bytes, so a shorter array throws
    ''' IndexOutOfRangeException. Zero bytes are skipped rather than ending the text. Each other
    ''' byte becomes Chr of its value. If every byte is zero, strWork is never assigned and Nothing
    ''' is returned.
    ''' </summary>
    Private Function ConvertByteArrayToString(ByVal btText() As Byte) As String
        Dim i As Integer
        Dim strWork As String

        i = 0
        For i = 0 To MAX_STRING_LENGTH - 1
            If btText(i) <> 0 Then
                strWork = strWork + Chr(btText(i))
            End If
        Next
        Return strWork
    End Function

    Public Function ChecaHardLock() As String
        Dim funfunretBA As String = ""

        Return funfunretBA
    End Function
    ''' <summary>
    ''' Takes the increment from the profile's parent alignment and then runs the same steps as the
    ''' alignment-based variants below.
    ''' </summary>
    Public Function formataEstacaExibeAlinhVertical(ByVal oProfile As Autodesk.AECC.Interop.Land.AeccProfile, ByVal formataValor As Double) As String
        Dim incrementoEstacaoIndex As Double
        Dim inteiro As String
        Dim decimal1 As String
        Dim formataExibeAlinh As String
        Dim idx As Integer
        Dim Texto As String
        Dim tamanho As Integer
        Dim tamanhoDecimal As Integer
        Dim tamanhoDecimal2 As Integer
        Dim verificaPonto As Boolean
        incrementoEstacaoIndex = oProfile.Alignment.StationIndexIncrement
        Texto = formataValor

        verificaPonto = False
        tamanho = Len(Texto)
        tamanhoDecimal = 0
        For i = 0 To tamanho - 1 ' comeca em zero para pode acessar a posicao zero da string 
            If Mid(Texto, i + 1, 1) = DLLC3DDLLCommands.Ponto Then
                verificaPonto = True
            End If
            If verificaPonto = False Then
                tamanhoDecimal = tamanhoDecimal + 1
            End If
            If verificaPonto = True Then
                tamanhoDecimal2 = tamanhoDecimal2 + 1
            End If
        Next
        ' Worked example, assuming Ponto equals the "." that Str always writes: distance 1204.5
        ' with increment 100 gives Str(12.045) = " 12.045", and pegaInteiro turns that into 12.
        ' Distances below one increment, negatives included, keep a count of 0 and carry the whole
        ' value as the remainder.
        If formataValor >= incrementoEstacaoIndex Then
            inteiro = pegaInteiro(Str(formataValor / incrementoEstacaoIndex))
        Else
            inteiro = 0
        End If

        ' This is the remainder after removing whole increments, 1204.5 - 12 * 100 = 4.5 in the
        ' example, which "#0.000" renders as "4.500".
        If formataValor - inteiro * incrementoEstacaoIndex <> 0 Then
            decimal1 = Format(formataValor - Val(inteiro) * incrementoEstacaoIndex, "#0.000")

        Else
            ' In this branch the difference is zero, so the result is "0.000" as well.
            If formataValor - inteiro * incrementoEstacaoIndex < 1 Then
                decimal1 = Format(formataValor - inteiro * incrementoEstacaoIndex, "#0.000")
            Else
                decimal1 = "0.000"
            End If

        End If

        ' The remainder is padded to the increment's digit count minus one. For increment 100 that
        ' is 2, so "4.500" becomes "04.500" and the result is "12+04.500".
        decimal1 = verificaFormatacao(decimal1, incrementoEstacaoIndex)
        formataExibeAlinh = inteiro & "+" & decimal1
        Return formataExibeAlinh
    End Function
    ''' <summary>
    ''' Same as the profile version, but the increment comes straight from the given alignment.
    ''' </summary>
    Public Function formataEstacaExibeAlinhHorizontal(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal formataValor As Double) As String
        Dim incrementoEstacaoIndex As Double
        Dim inteiro As String
        Dim decimal1 As String
        Dim formataExibeAlinh As String
        Dim idx As Integer
        Dim Texto As String
        Dim tamanho As Integer
        Dim tamanhoDecimal As Integer
        Dim tamanhoDecimal2 As Integer
        Dim verificaPonto As Boolean
        incrementoEstacaoIndex = oAlignment.StationIndexIncrement
        Texto = formataValor

        verificaPonto = False
        tamanho = Len(Texto)
        tamanhoDecimal = 0
        For i = 0 To tamanho - 1 ' comeca em zero para pode acessar a posicao zero da string 
            If Mid(Texto, i + 1, 1) = DLLC3DDLLCommands.Ponto Then
                verificaPonto = True
            End If
            If verificaPonto = False Then
                tamanhoDecimal = tamanhoDecimal + 1
            End If
            If verificaPonto = True Then
                tamanhoDecimal2 = tamanhoDecimal2 + 1
            End If
        Next
        If formataValor >= incrementoEstacaoIndex Then
            inteiro = pegaInteiro(Str(formataValor / incrementoEstacaoIndex))
        Else
            inteiro = 0
        End If

        If formataValor - inteiro * incrementoEstacaoIndex <> 0 Then
            decimal1 = Format(formataValor - Val(inteiro) * incrementoEstacaoIndex, "#0.000")

        Else
            If formataValor - inteiro * incrementoEstacaoIndex < 1 Then
                decimal1 = Format(formataValor - inteiro * incrementoEstacaoIndex, "#0.000")
            Else
                decimal1 = "0.000"
            End If

        End If

        decimal1 = verificaFormatacao(decimal1, incrementoEstacaoIndex)
        formataExibeAlinh = inteiro & "+" & decimal1
        Return formataExibeAlinh
    End Function
    ''' <summary>
    ''' Same steps as the horizontal alignment version.
    ''' </summary>
    Public Function formataEstacaExibeVerticalPorEstaca(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal formataValor As Double) As String
        Dim incrementoEstacaoIndex As Double
        Dim inteiro As String
        Dim decimal1 As String
        Dim formataExibeAlinh As String
        Dim idx As Integer
        Dim Texto As String
        Dim tamanho As Integer
        Dim tamanhoDecimal As Integer
        Dim tamanhoDecimal2 As Integer
        Dim verificaPonto As Boolean
        incrementoEstacaoIndex = oAlignment.StationIndexIncrement
        Texto = formataValor

        verificaPonto = False
        tamanho = Len(Texto)
        tamanhoDecimal = 0
        For i = 0 To tamanho - 1 ' comeca em zero para pode acessar a posicao zero da string 
            If Mid(Texto, i + 1, 1) = "." Then
                verificaPonto = True
            End If
            If verificaPonto = False Then
                tamanhoDecimal = tamanhoDecimal + 1
            End If
            If verificaPonto = True Then
                tamanhoDecimal2 = tamanhoDecimal2 + 1
            End If
        Next
        If formataValor >= incrementoEstacaoIndex Then
            inteiro = pegaInteiro(Str(formataValor / incrementoEstacaoIndex))
        Else
            inteiro = 0
        End If

        If formataValor - inteiro * incrementoEstacaoIndex <> 0 Then
            decimal1 = Format(formataValor - Val(inteiro) * incrementoEstacaoIndex, "#0.000")

        Else
            If formataValor - inteiro * incrementoEstacaoIndex < 1 Then
                decimal1 = Format(formataValor - inteiro * incrementoEstacaoIndex, "#0.000")
            Else
                decimal1 = "0.000"
            End If

        End If
        decimal1 = verificaFormatacao(decimal1, incrementoEstacaoIndex)
        formataExibeAlinh = inteiro & "+" & decimal1
        Return formataExibeAlinh
    End Function

    ''' <summary>
    ''' Same steps as the other alignment-based formatters.
    ''' </summary>
    Public Function formataEstacaExibeHorizontalPorEstaca(ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment, ByVal formataValor As Double) As String
        Dim incrementoEstacaoIndex As Double
        Dim inteiro As String
        Dim decimal1 As String
        Dim formataExibeAlinh As String
        Dim idx As Integer
        Dim Texto As String
        Dim tamanho As Integer
        Dim tamanhoDecimal As Integer
        Dim tamanhoDecimal2 As Integer
        Dim verificaPonto As Boolean
        incrementoEstacaoIndex = oAlignment.StationIndexIncrement
        Texto = formataValor

        verificaPonto = False
        tamanho = Len(Texto)
        tamanhoDecimal = 0
        For i = 0 To tamanho - 1 ' comeca em zero para pode acessar a posicao zero da string 
            If Mid(Texto, i + 1, 1) = "." Then
                verificaPonto = True
            End If
            If verificaPonto = False Then
                tamanhoDecimal = tamanhoDecimal + 1
            End If
            If verificaPonto = True Then
                tamanhoDecimal2 = tamanhoDecimal2 + 1
            End If
        Next
        If formataValor >= incrementoEstacaoIndex Then
            inteiro = pegaInteiro(Str(formataValor / incrementoEstacaoIndex))
        Else
            inteiro = 0
        End If

        If formataValor - inteiro * incrementoEstacaoIndex <> 0 Then
            decimal1 = Format(formataValor - Val(inteiro) * incrementoEstacaoIndex, "#0.000")

        Else
            If formataValor - inteiro * incrementoEstacaoIndex < 1 Then
                decimal1 = Format(formataValor - inteiro * incrementoEstacaoIndex, "#0.000")
            Else
                decimal1 = "0.000"
            End If

        End If

        decimal1 = verificaFormatacao(decimal1, incrementoEstacaoIndex)
        formataExibeAlinh = inteiro & "+" & decimal1
        Return formataExibeAlinh
    End Function

    ''' <summary>
    ''' Copies the characters that come before the first Ponto, so the value is truncated toward
    ''' zero, not rounded. The kept text, which may start with the space that Str adds, is converted
    ''' to Int64 when returned. " 12.045" yields 12.
    ''' </summary>
    Public Function pegaInteiro(ByVal parte1 As String) As Int64
        Dim tamanhoInteiro As Integer
        Dim bPonto As Boolean
        Dim inteiro As String
        Dim n As Integer
        inteiro = ""
        tamanhoInteiro = Len(parte1)
        bPonto = False
        For n = 0 To tamanhoInteiro - 1 Step 1
            If (Mid(parte1, n + 1, 1) <> DLLC3DDLLCommands.Ponto) And (bPonto = False) Then
                inteiro = inteiro + Mid(parte1, n + 1, 1)
            End If
            If Mid(parte1, n + 1, 1) = DLLC3DDLLCommands.Ponto Then
                bPonto = True
                ' Pushing n past the bound ends the For loop at the first Ponto.
                n = tamanhoInteiro
            End If
        Next
        If inteiro <> " " Then
            Return inteiro
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Counts the characters before the first Ponto in parte2, or all of them if there is none. The
    ''' target width is Len(indexIncrement) - 1, where the Double increment becomes text such as
    ''' "100". Zeros are prepended only when the count is short. Text at or above the width is
    ''' returned unchanged.
    ''' </summary>
    Public Function verificaFormatacao(ByVal parte2 As String, ByVal indexIncrement As String) As String
        Dim tamanhoIncrement As Integer
        Dim tamanhoDecimal As Integer
        Dim totalZero As Integer
        Dim parteFinal As String
        Dim verificarPonto As Boolean
        Dim n As Integer
        tamanhoIncrement = Len(indexIncrement)
        tamanhoDecimal = Len(parte2)
        verificarPonto = False
        For n = 0 To tamanhoDecimal - 1
            If (Mid(parte2, n + 1, 1) <> DLLC3DDLLCommands.Ponto) And (verificarPonto = False) Then
                totalZero = totalZero + 1
            End If
            If Mid(parte2, n + 1, 1) = DLLC3DDLLCommands.Ponto Then
                verificarPonto = True
                n = tamanhoDecimal
            End If
        Next
        ' An increment of 20 gives a width of 1, so "4.500" stays as it is.
        If totalZero = tamanhoIncrement - 1 Then
            parteFinal = parte2
        End If
        If totalZero < tamanhoIncrement - 1 Then
            Dim qtdZero As Integer
            qtdZero = tamanhoIncrement - 1 - totalZero
            For i = 0 To qtdZero - 1
                parte2 = "0" & parte2
            Next
            parteFinal = parte2
        End If
        If totalZero > tamanhoIncrement - 1 Then
            parteFinal = parte2
        End If
        Return parteFinal
    End Function

    ''' <summary>
    ''' Parses "count+offset" station text and returns count times the rounded increment plus
    ''' offset, as a string in the current culture's format.
    ''' </summary>
    Public Function valorEstaca(ByVal valor As String, ByVal oAlignment As Autodesk.AECC.Interop.Land.AeccAlignment) As String
        Dim verificarMais As Boolean
        Dim posReal As String
        Dim posImaginaria As String
        Dim pos As Integer
        Dim tamanho As Integer
        Dim posReal_Int As String = ""
        Dim posReal_Dec As String = ""
        Dim saida As String
        Dim dcInteger As Integer
        Dim leitor As String
        Dim leitor2 As String
        ' Strips the text that ListViewSubItem.ToString wraps around the value, so a list cell can
        ' be passed in directly.
        valor = valor.Replace("ListViewSubItem: {", "").Replace("}", "")

        ' CInt rounds to the nearest integer, with halves going to the even number, so a
        ' fractional increment is not used exactly.
        dcInteger = CInt(oAlignment.StationIndexIncrement)

        tamanho = Len(valor)
        verificarMais = False
        For i = 1 To tamanho
            leitor = Mid(valor, i, 1)
            If leitor = "+" Then
                verificarMais = True
                pos = (i + 1)
                ' Setting i past tamanho stops the loop at the first "+". pos then indexes the
                ' character after it.
                i = tamanho + 1
            Else
                If verificarMais = False And leitor <> "+" Then
                    posReal_Int = posReal_Int & leitor
                End If
            End If

        Next
        If verificarMais Then
            ' The offset is the whole rest after the "+" (a ListViewSubItem's closing "}" was
            ' stripped with its prefix).
            posReal_Dec = Mid(valor, pos, tamanho - pos + 1)
        End If


        ' Val reads only a leading number, always with "." as the decimal point. "12+04.500" at
        ' increment 100 gives 12*100 + 4.5 = 1204.5. Text with no "+" is treated as a bare count,
        ' so "12" gives 1200. A trailing "+" gives an empty offset, which counts as 0.
        saida = (Val(posReal_Int) * dcInteger) + Val(posReal_Dec)

        Return saida

    End Function

    ''' <summary>
    ''' Keeps every "\"-separated segment except the last, each followed by "\". "C:\a\b\f.txt"
    ''' becomes "C:\a\b\", a path ending in "\" comes back unchanged, and a name with no "\" yields
    ''' "".
    ''' </summary>
    Public Function getDiretorio(ByVal nomeDiretorio As String)
        Dim auxString() As String
        Dim c As Integer
        Dim resultado As String = ""

        auxString = (nomeDiretorio).Split("\")

        For c = 0 To auxString.Length - 2

            resultado = resultado & auxString.GetValue(c) & "\"

        Next

        getDiretorio = resultado.Substring(0, resultado.Length)
    End Function

End Module
End Namespace
