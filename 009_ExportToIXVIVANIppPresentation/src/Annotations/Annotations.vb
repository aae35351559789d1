' Enum types used as arguments to annotation attributes; the three Flags enums are bit masks meant
' to be combined with Or.
#Region " JetBrains Annotations "
Namespace Annotations

	Public Enum AssertionConditionType
		IS_TRUE
		IS_FALSE
		IS_NULL
		IS_NOT_NULL
	End Enum

	<Flags>
	Public Enum CollectionAccessType
		None = 0
		Read = 1 << 0
		ModifyExistingContent = 1 << 1
		''' <summary>
		''' UpdatedContent also carries the ModifyExistingContent bit, so its value is 2 Or 4 = 6.
		''' </summary>
		UpdatedContent = ModifyExistingContent Or 1 << 2
	End Enum

	<Flags>
	Public Enum ImplicitUseKindFlags
		''' <summary>
		''' Default is 7, which is Access, Assign and InstantiatedWithFixedConstructorSignature set
		''' together.
		''' </summary>
		[Default] = 7
		Access = 1
		Assign = 2
		InstantiatedWithFixedConstructorSignature = 4
		InstantiatedNoFixedConstructorSignature = 8
	End Enum

	<Flags>
	Public Enum ImplicitUseTargetFlags
		[Default] = 1
		Itself = 1
		Members = 2
		WithMembers = Itself Or Members
	End Enum
End Namespace
#End Region
