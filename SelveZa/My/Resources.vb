Namespace My.Resources

    ''' <summary>The form's button images: blank placeholders.</summary>
    <HideModuleName>
    Friend Module Resources
        ''' <summary>
        ''' Each read builds a new 16 by 16 bitmap, transparent by default, so callers never share
        ''' one instance and no image is cached.
        ''' </summary>
        Friend ReadOnly Property PickEntityBmp As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' Like the picker image, this returns a fresh blank 16 by 16 bitmap on every read.
        ''' </summary>
        Friend ReadOnly Property AddButton As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property

        ''' <summary>
        ''' This is also a new blank 16 by 16 bitmap per read, so the three images differ only in
        ''' name.
        ''' </summary>
        Friend ReadOnly Property Delete As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property
    End Module

    ''' <summary>The report's messages and texts.</summary>
    Friend Module LocalizedStrings
        ''' <summary>{0} is the drawing's name.</summary>
        Friend Const Msg_No_Corridors_In_Drawing As String = "O desenho {0} não contém corredores."
        ''' <summary>
        ''' Unlike the message above, these messages hold no format placeholder, so they need no
        ''' String.Format call.
        ''' </summary>
        Friend Const NotasServico_Msg_NoAlignment As String = "Nenhum corredor tem alinhamento de linha base."
        Friend Const NotasServico_Msg_NoLineGrp As String = "O alinhamento não tem grupos de linhas de amostragem."
        Friend Const NotasServico_Msg_NoLine As String = "Nenhum código de link encontrado nas linhas de amostragem."
        Friend Const NotasServico_Msg_NoSampleLine As String = "O grupo não tem linhas de amostragem."
        Friend Const NotasServico_Msg_Added As String = "Este código já foi adicionado para este corredor e alinhamento."
        Friend Const NotasServico_Msg_NoComponent As String = "Adicione ao menos um código à lista antes de criar o relatório."
        Friend Const NotasServico_Msg_SelectCorridor As String = "Selecione um corredor: "
        Friend Const NotasServico_Msg_SelectReject As String = "O objeto selecionado não é um corredor."
        Friend Const NotasServico_Html_Title As String = "Notas de Serviço"
        ''' <summary>
        ''' The cut, fill and offset labels end with a space, so a value appended to them stays
        ''' apart from the word.
        ''' </summary>
        Friend Const NSTabela_Html_C As String = "Corte "
        Friend Const NSTabela_Html_F As String = "Aterro "
        Friend Const NSTabela_Html_At As String = "Afastamento "
    End Module

End Namespace
