'------------------------------------------------------------------------------
' Strongly typed access to My Project\Resources.resx: the Simplified Chinese names of the
' families, library folders and parameters (their English twins are in modImport.vb and
' RevitDBUtils.vb).
'------------------------------------------------------------------------------

Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("ZenteVel.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property nameStructuralColumnsConcrete() As String
            Get
                Return ResourceManager.GetString("nameStructuralColumnsConcrete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property nameStructuralColumnsSteel() As String
            Get
                Return ResourceManager.GetString("nameStructuralColumnsSteel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property nameStructuralColumnsWood() As String
            Get
                Return ResourceManager.GetString("nameStructuralColumnsWood", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property nameStructuralFramingConcrete() As String
            Get
                Return ResourceManager.GetString("nameStructuralFramingConcrete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property nameStructuralFramingPrecaseConcrete() As String
            Get
                Return ResourceManager.GetString("nameStructuralFramingPrecaseConcrete", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property nameStructuralFramingSteel() As String
            Get
                Return ResourceManager.GetString("nameStructuralFramingSteel", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property nameStructuralFramingWood() As String
            Get
                Return ResourceManager.GetString("nameStructuralFramingWood", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strAngle() As String
            Get
                Return ResourceManager.GetString("strAngle", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCONCRETE_RECTANGULAR_BEAM() As String
            Get
                Return ResourceManager.GetString("strCONCRETE_RECTANGULAR_BEAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCONCRETE_RECTANGULAR_COLUMN() As String
            Get
                Return ResourceManager.GetString("strCONCRETE_RECTANGULAR_COLUMN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCONCRETE_ROUND_COLUMN() As String
            Get
                Return ResourceManager.GetString("strCONCRETE_ROUND_COLUMN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strCONCRETE_SQUARE_COLUMN() As String
            Get
                Return ResourceManager.GetString("strCONCRETE_SQUARE_COLUMN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strDEPTH() As String
            Get
                Return ResourceManager.GetString("strDEPTH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strLENGTH() As String
            Get
                Return ResourceManager.GetString("strLENGTH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPlate() As String
            Get
                Return ResourceManager.GetString("strPlate", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_DOUBLE_TEE() As String
            Get
                Return ResourceManager.GetString("strPRECAST_DOUBLE_TEE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_INVERTED_TEE() As String
            Get
                Return ResourceManager.GetString("strPRECAST_INVERTED_TEE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_L_SHAPED_BEAM() As String
            Get
                Return ResourceManager.GetString("strPRECAST_L_SHAPED_BEAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_RECTANGULAR_BEAM() As String
            Get
                Return ResourceManager.GetString("strPRECAST_RECTANGULAR_BEAM", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_RECTANGULAR_COLUMN() As String
            Get
                Return ResourceManager.GetString("strPRECAST_RECTANGULAR_COLUMN", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strPRECAST_SINGLE_TEE() As String
            Get
                Return ResourceManager.GetString("strPRECAST_SINGLE_TEE", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strRoundBar() As String
            Get
                Return ResourceManager.GetString("strRoundBar", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSeat() As String
            Get
                Return ResourceManager.GetString("strSeat", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSLAB_DEPTH() As String
            Get
                Return ResourceManager.GetString("strSLAB_DEPTH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strSTEM_WIDTH() As String
            Get
                Return ResourceManager.GetString("strSTEM_WIDTH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strTEE_WIDTH() As String
            Get
                Return ResourceManager.GetString("strTEE_WIDTH", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strTHICKNESS() As String
            Get
                Return ResourceManager.GetString("strTHICKNESS", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property strWIDTH() As String
            Get
                Return ResourceManager.GetString("strWIDTH", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
