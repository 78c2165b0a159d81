' Strongly typed access to LocalizedStrings.resx (the dialog's messages and report texts).

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Class LocalizedStrings

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("SelveZa.LocalizedStrings", GetType(LocalizedStrings).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  O desenho {0} não contém corredores.
        '''</summary>
        Friend Shared ReadOnly Property Msg_No_Corridors_In_Drawing() As String
            Get
                Return ResourceManager.GetString("Msg_No_Corridors_In_Drawing")
            End Get
        End Property

        '''<summary>
        '''  a 
        '''</summary>
        Friend Shared ReadOnly Property NSTabela_Html_At() As String
            Get
                Return ResourceManager.GetString("NSTabela_Html_At")
            End Get
        End Property

        '''<summary>
        '''  Corte 
        '''</summary>
        Friend Shared ReadOnly Property NSTabela_Html_C() As String
            Get
                Return ResourceManager.GetString("NSTabela_Html_C")
            End Get
        End Property

        '''<summary>
        '''  Aterro 
        '''</summary>
        Friend Shared ReadOnly Property NSTabela_Html_F() As String
            Get
                Return ResourceManager.GetString("NSTabela_Html_F")
            End Get
        End Property

        '''<summary>
        '''  Notas de Serviço
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Html_Title() As String
            Get
                Return ResourceManager.GetString("NotasServico_Html_Title")
            End Get
        End Property

        '''<summary>
        '''  Este código de link já foi adicionado à lista.
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Msg_Added() As String
            Get
                Return ResourceManager.GetString("NotasServico_Msg_Added")
            End Get
        End Property

        '''<summary>
        '''  Nenhum corredor do desenho tem alinhamento base.
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Msg_NoAlignment() As String
            Get
                Return ResourceManager.GetString("NotasServico_Msg_NoAlignment")
            End Get
        End Property

        '''<summary>
        '''  Adicione ao menos um código de link à lista.
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Msg_NoComponent() As String
            Get
                Return ResourceManager.GetString("NotasServico_Msg_NoComponent")
            End Get
        End Property

        '''<summary>
        '''  Nenhum código de link encontrado nas linhas de amostragem.
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Msg_NoLine() As String
            Get
                Return ResourceManager.GetString("NotasServico_Msg_NoLine")
            End Get
        End Property

        '''<summary>
        '''  O alinhamento não tem grupo de linhas de amostragem.
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Msg_NoLineGrp() As String
            Get
                Return ResourceManager.GetString("NotasServico_Msg_NoLineGrp")
            End Get
        End Property

        '''<summary>
        '''  O grupo de linhas de amostragem não tem linhas de amostragem.
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Msg_NoSampleLine() As String
            Get
                Return ResourceManager.GetString("NotasServico_Msg_NoSampleLine")
            End Get
        End Property

        '''<summary>
        '''  Selecione um corredor: 
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Msg_SelectCorridor() As String
            Get
                Return ResourceManager.GetString("NotasServico_Msg_SelectCorridor")
            End Get
        End Property

        '''<summary>
        '''  O objeto selecionado não é um corredor.
        '''</summary>
        Friend Shared ReadOnly Property NotasServico_Msg_SelectReject() As String
            Get
                Return ResourceManager.GetString("NotasServico_Msg_SelectReject")
            End Get
        End Property
    End Class
End Namespace
