' The project's resources (My Project\Resources.resx), read through My.Resources.
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SyvaVex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property strCONCRETE_RECTANGULAR_COLUMN() As String
            Get
                Return ResourceManager.GetString("strCONCRETE_RECTANGULAR_COLUMN")
            End Get
        End Property

        Friend ReadOnly Property strCONCRETE_ROUND_COLUMN() As String
            Get
                Return ResourceManager.GetString("strCONCRETE_ROUND_COLUMN")
            End Get
        End Property

        Friend ReadOnly Property strCONCRETE_SQUARE_COLUMN() As String
            Get
                Return ResourceManager.GetString("strCONCRETE_SQUARE_COLUMN")
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_RECTANGULAR_COLUMN() As String
            Get
                Return ResourceManager.GetString("strPRECAST_RECTANGULAR_COLUMN")
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_DOUBLE_TEE() As String
            Get
                Return ResourceManager.GetString("strPRECAST_DOUBLE_TEE")
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_INVERTED_TEE() As String
            Get
                Return ResourceManager.GetString("strPRECAST_INVERTED_TEE")
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_L_SHAPED_BEAM() As String
            Get
                Return ResourceManager.GetString("strPRECAST_L_SHAPED_BEAM")
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_RECTANGULAR_BEAM() As String
            Get
                Return ResourceManager.GetString("strPRECAST_RECTANGULAR_BEAM")
            End Get
        End Property

        Friend ReadOnly Property strCONCRETE_RECTANGULAR_BEAM() As String
            Get
                Return ResourceManager.GetString("strCONCRETE_RECTANGULAR_BEAM")
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_SINGLE_TEE() As String
            Get
                Return ResourceManager.GetString("strPRECAST_SINGLE_TEE")
            End Get
        End Property

        Friend ReadOnly Property strPlate() As String
            Get
                Return ResourceManager.GetString("strPlate")
            End Get
        End Property

        Friend ReadOnly Property strRoundBar() As String
            Get
                Return ResourceManager.GetString("strRoundBar")
            End Get
        End Property

        Friend ReadOnly Property strDEPTH() As String
            Get
                Return ResourceManager.GetString("strDEPTH")
            End Get
        End Property

        Friend ReadOnly Property strWIDTH() As String
            Get
                Return ResourceManager.GetString("strWIDTH")
            End Get
        End Property

        Friend ReadOnly Property strSTEM_WIDTH() As String
            Get
                Return ResourceManager.GetString("strSTEM_WIDTH")
            End Get
        End Property

        Friend ReadOnly Property strSLAB_DEPTH() As String
            Get
                Return ResourceManager.GetString("strSLAB_DEPTH")
            End Get
        End Property

        Friend ReadOnly Property strTEE_WIDTH() As String
            Get
                Return ResourceManager.GetString("strTEE_WIDTH")
            End Get
        End Property

        Friend ReadOnly Property strSeat() As String
            Get
                Return ResourceManager.GetString("strSeat")
            End Get
        End Property

        Friend ReadOnly Property strLENGTH() As String
            Get
                Return ResourceManager.GetString("strLENGTH")
            End Get
        End Property

        Friend ReadOnly Property strTHICKNESS() As String
            Get
                Return ResourceManager.GetString("strTHICKNESS")
            End Get
        End Property

        Friend ReadOnly Property strAngle() As String
            Get
                Return ResourceManager.GetString("strAngle")
            End Get
        End Property

        Friend ReadOnly Property nameStructuralColumnsSteel() As String
            Get
                Return ResourceManager.GetString("nameStructuralColumnsSteel")
            End Get
        End Property

        Friend ReadOnly Property nameStructuralColumnsConcrete() As String
            Get
                Return ResourceManager.GetString("nameStructuralColumnsConcrete")
            End Get
        End Property

        Friend ReadOnly Property nameStructuralColumnsWood() As String
            Get
                Return ResourceManager.GetString("nameStructuralColumnsWood")
            End Get
        End Property

        Friend ReadOnly Property nameStructuralFramingSteel() As String
            Get
                Return ResourceManager.GetString("nameStructuralFramingSteel")
            End Get
        End Property

        Friend ReadOnly Property nameStructuralFramingConcrete() As String
            Get
                Return ResourceManager.GetString("nameStructuralFramingConcrete")
            End Get
        End Property

        Friend ReadOnly Property nameStructuralFramingPrecaseConcrete() As String
            Get
                Return ResourceManager.GetString("nameStructuralFramingPrecaseConcrete")
            End Get
        End Property

        Friend ReadOnly Property nameStructuralFramingWood() As String
            Get
                Return ResourceManager.GetString("nameStructuralFramingWood")
            End Get
        End Property

    End Module

End Namespace
