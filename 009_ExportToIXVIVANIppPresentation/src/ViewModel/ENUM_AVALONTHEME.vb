' Names five visual themes that the docking layout can be given.
Namespace ViewModel

	Public Enum ENUM_AVALONTHEME
		AERO
		VS2010
		METRO
		EXPRESSION_DARK
		EXPRESSION_LIGHT
	End Enum
End Namespace
