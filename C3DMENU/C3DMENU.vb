' Adds the Relatorios category with this plug-in's tools to the host's toolbox.
Module C3DMENU

    Sub Main()
        Global.C3DDLL.C3DDLL.DLLC3DDLLCommands.criaMenu()
    End Sub

End Module
