''' <summary>
''' Summary of DigitSet.
''' </summary>
Public Class DigitSet
	''' <summary>
	''' Ten consecutive decimal codes, so digit d maps to ZERO + d; for example, 3 gives 6115.
	''' </summary>
	public Shared ZERO As Integer = 6112 
	public Shared ONE As Integer = 6113 
	public Shared TWO As Integer = 6114 
	public Shared THREE As Integer = 6115
	public Shared FOUR As Integer = 6116 
	public Shared FIVE As Integer = 6117 
	public Shared SIX As Integer = 6118 
	public Shared SEVEN As Integer = 6119
	public Shared EIGHT As Integer = 6120 
	public Shared NINE As Integer = 6121 
	
End Class
