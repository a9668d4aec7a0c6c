''' <summary>
''' Provides shared real-valued reciprocal, inverse and hyperbolic trigonometric helpers, a nested
''' Complex number type, and a routine that counts the decimal places of a Double. The real helpers
''' are plain formulas over System.Math with no range checks, so out-of-domain inputs come back as
''' Infinity or NaN rather than as exceptions. Complex keeps its two Double parts private, gets
''' values through Cplex or widening conversions from the built-in numeric types, and overloads +,
''' -, * and / for Complex with Byte, Short, Integer, Long, Single or Double on either side. Its
''' functions build in layers: ImAbs and ImArg give polar form for ImSqrt and ImLn, while ImCos and
''' ImSin use the outer class's Exp-based Sinh and Cosh, and ImTan divides those two.
''' </summary>
Public Class Math_Function_Library


    ''' <summary>
    ''' Secant as the reciprocal of cosine; Double division turns a zero cosine into Infinity
    ''' instead of an exception, though Math.Cos(Math.PI / 2) is a tiny nonzero value, so the result
    ''' there is a very large finite number.
    ''' </summary>
    Public Shared Function Sec(ByVal a As Double) As Double
        Return 1 / Math.Cos(a)
    End Function


    ''' <summary>
    ''' Cosecant as 1 / Sin; at a = 0 the sine is exactly zero and the result is Infinity.
    ''' </summary>
    Public Shared Function Cosec(ByVal a As Double) As Double
        Return 1 / Math.Sin(a)
    End Function

    ''' <summary>
    ''' Cotangent as 1 / Tan; at a = 0 the result is Infinity, and near pi / 2 the huge tangent
    ''' gives a tiny nonzero value.
    ''' </summary>
    Public Shared Function Cot(ByVal a As Double) As Double
        Return 1 / Math.Tan(a)
    End Function


    ''' <summary>
    ''' Uses asin(a) = atan(a / sqrt(1 - a^2)), giving results in [-pi/2, pi/2]. At a = 1 the
    ''' denominator is 0, a / 0 is +Infinity and Atan returns pi/2; for |a| &gt; 1 the square root
    ''' of a negative number is NaN.
    ''' </summary>
    Public Shared Function Asin(ByVal a As Double) As Double
        Return Math.Atan(a / Math.Sqrt(1 - a ^ 2))
    End Function

    ''' <summary>
    ''' Uses acos(a) = pi/2 - asin(a), giving results in [0, pi]. Example a = 0.5: Atan(-0.5 /
    ''' 0.866) = -pi/6, plus pi/2 gives pi/3; a = -1 gives Atan(+Infinity) + pi/2 = pi.
    ''' </summary>
    Public Shared Function Acos(ByVal a As Double) As Double
        Return Math.Atan(-a / Math.Sqrt(1 - a ^ 2)) + System.Math.PI / 2
    End Function


    ''' <summary>
    ''' Hyperbolic sine from two exponentials; for a above about 710 Exp overflows, so the result is
    ''' Infinity.
    ''' </summary>
    Public Shared Function Sinh(ByVal a As Double) As Double
        Return (Math.Exp(a) - Math.Exp(-a)) / 2
    End Function

    ''' <summary>
    ''' Hyperbolic cosine from two exponentials, at least 1 for finite a; ImCos and ImSin call this
    ''' and Sinh.
    ''' </summary>
    Public Shared Function Cosh(ByVal a As Double) As Double
        Return (Math.Exp(a) + Math.Exp(-a)) / 2
    End Function

    ''' <summary>
    ''' Delegates to Math.Tanh, which approaches ±1 for large |a| even where the Exp-based Sinh and
    ''' Cosh above reach Infinity.
    ''' </summary>
    Public Shared Function Tanh(ByVal a As Double) As Double
        Return Math.Tanh(a)
    End Function

    ''' <summary>
    ''' Complex is a class, so variables hold references: assignment shares one instance, and an
    ''' operand of Nothing makes any operator here throw NullReferenceException when it reads the
    ''' fields.
    ''' </summary>
    Public Class Complex
        ''' <summary>
        ''' Class-level Dim makes both parts Private, so outside code reads them only through ImReal
        ''' and Imaginary and changes them only through SetReal and SetImag.
        ''' </summary>
        Dim re, im As Double   '复数类包含实部虚部
        ''' <summary>
        ''' The default value is 0 + 0i.
        ''' </summary>
        Sub New()
            re = 0
            im = 0
        End Sub
        '重定义构造函数，方便Complex new对象
        Public Shared Function Cplex(ByVal a As Double, ByVal b As Double) As Complex
            ' Builds a new instance from both parts; the widening conversions below also go
            ' through here with an imaginary part of 0.
            Dim temp As Complex = New Complex
            temp.re = a
            temp.im = b
            Return temp
        End Function


        ''' <summary>
        ''' Returns the same instance rather than a new one, so a later SetReal or SetImag on the
        ''' result also changes a.
        ''' </summary>
        Public Shared Operator +(ByVal a As Complex) As Complex
            Return a
        End Operator

        ''' <summary>
        ''' Negation builds a new instance with both parts negated.
        ''' </summary>
        Public Shared Operator -(ByVal a As Complex) As Complex
            Dim temp As Complex = New Complex
            temp.re = -a.re
            temp.im = -a.im
            Return temp
        End Operator


        ''' <summary>
        ''' Scalar-plus-Complex: the scalar is widened to Double and added only to the real part,
        ''' while the imaginary part is copied. One overload per numeric type gives each an exact
        ''' match; a Long beyond 2^53 loses precision when widened.
        ''' </summary>
        Public Shared Operator +(ByVal a As Byte, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a + b.re
            temp.im = b.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Short, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a + b.re
            temp.im = b.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Integer, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a + b.re
            temp.im = b.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Long, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a + b.re
            temp.im = b.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Single, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a + b.re
            temp.im = b.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Double, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a + b.re
            temp.im = b.im
            Return temp
        End Operator


        ''' <summary>
        ''' Mirror of the scalar-left additions, so operand order does not matter.
        ''' </summary>
        Public Shared Operator +(ByVal a As Complex, ByVal b As Byte) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re + b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Complex, ByVal b As Short) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re + b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Complex, ByVal b As Integer) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re + b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Complex, ByVal b As Long) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re + b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Complex, ByVal b As Single) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re + b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator +(ByVal a As Complex, ByVal b As Double) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re + b
            temp.im = a.im
            Return temp
        End Operator


        ''' <summary>
        ''' Componentwise sum of both parts.
        ''' </summary>
        Public Shared Operator +(ByVal a As Complex, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re + b.re
            temp.im = a.im + b.im
            Return temp
        End Operator


        ''' <summary>
        ''' The scalar minus b: real part a - b.re, imaginary part -b.im. Example: 5 - (2 + 3i) = 3
        ''' - 3i.
        ''' </summary>
        Public Shared Operator -(ByVal a As Byte, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a - b.re
            temp.im = -b.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Short, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a - b.re
            temp.im = -b.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Integer, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a - b.re
            temp.im = -b.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Long, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a - b.re
            temp.im = -b.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Single, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a - b.re
            temp.im = -b.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Double, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a - b.re
            temp.im = -b.im
            Return temp
        End Operator


        ''' <summary>
        ''' Subtracting a scalar changes only the real part; the imaginary part is copied.
        ''' </summary>
        Public Shared Operator -(ByVal a As Complex, ByVal b As Byte) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re - b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Complex, ByVal b As Short) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re - b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Complex, ByVal b As Integer) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re - b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Complex, ByVal b As Long) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re - b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Complex, ByVal b As Single) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re - b
            temp.im = a.im
            Return temp
        End Operator

        Public Shared Operator -(ByVal a As Complex, ByVal b As Double) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re - b
            temp.im = a.im
            Return temp
        End Operator


        ''' <summary>
        ''' Componentwise difference of both parts.
        ''' </summary>
        Public Shared Operator -(ByVal a As Complex, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re - b.re
            temp.im = a.im - b.im
            Return temp
        End Operator


        ''' <summary>
        ''' Scalar multiplication scales both parts. Example: 2 * (1 + 3i) = 2 + 6i.
        ''' </summary>
        Public Shared Operator *(ByVal a As Byte, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a * b.re
            temp.im = a * b.im
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Short, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a * b.re
            temp.im = a * b.im
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Integer, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a * b.re
            temp.im = a * b.im
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Long, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a * b.re
            temp.im = a * b.im
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Single, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a * b.re
            temp.im = a * b.im
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Double, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a * b.re
            temp.im = a * b.im
            Return temp
        End Operator


        ''' <summary>
        ''' Mirror of the scalar-left products.
        ''' </summary>
        Public Shared Operator *(ByVal a As Complex, ByVal b As Byte) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re * b
            temp.im = a.im * b
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Complex, ByVal b As Short) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re * b
            temp.im = a.im * b
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Complex, ByVal b As Integer) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re * b
            temp.im = a.im * b
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Complex, ByVal b As Long) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re * b
            temp.im = a.im * b
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Complex, ByVal b As Single) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re * b
            temp.im = a.im * b
            Return temp
        End Operator

        Public Shared Operator *(ByVal a As Complex, ByVal b As Double) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re * b
            temp.im = a.im * b
            Return temp
        End Operator


        ''' <summary>
        ''' (x + yi)(u + vi) = (xu - yv) + (xv + yu)i. Example: (1 + 2i)(3 + 4i) = (3 - 8) + (4 +
        ''' 6)i = -5 + 10i.
        ''' </summary>
        Public Shared Operator *(ByVal a As Complex, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re * b.re - a.im * b.im
            temp.im = a.re * b.im + a.im * b.re
            Return temp
        End Operator


        ''' <summary>
        ''' Builds the reciprocal 1/b = conj(b) / |b|^2 in temp2, then calls the
        ''' scalar-times-Complex overload of the same type. Example: 2 / (1 + i) has |b|^2 = 2 and
        ''' temp2 = 0.5 - 0.5i, giving 1 - i. When b is 0, both reciprocal parts are 0 / 0 = NaN.
        ''' </summary>
        Public Shared Operator /(ByVal a As Byte, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex, temp2 As Complex = New Complex

            temp2.re = b.re / (b.re ^ 2 + b.im ^ 2)
            temp2.im = -b.im / (b.re ^ 2 + b.im ^ 2)
            temp = a * temp2
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Short, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex, temp2 As Complex = New Complex

            temp2.re = b.re / (b.re ^ 2 + b.im ^ 2)
            temp2.im = -b.im / (b.re ^ 2 + b.im ^ 2)
            temp = a * temp2
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Integer, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex, temp2 As Complex = New Complex

            temp2.re = b.re / (b.re ^ 2 + b.im ^ 2)
            temp2.im = -b.im / (b.re ^ 2 + b.im ^ 2)
            temp = a * temp2
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Long, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex, temp2 As Complex = New Complex

            temp2.re = b.re / (b.re ^ 2 + b.im ^ 2)
            temp2.im = -b.im / (b.re ^ 2 + b.im ^ 2)
            temp = a * temp2
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Single, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex, temp2 As Complex = New Complex

            temp2.re = b.re / (b.re ^ 2 + b.im ^ 2)
            temp2.im = -b.im / (b.re ^ 2 + b.im ^ 2)
            temp = a * temp2
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Double, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex, temp2 As Complex = New Complex

            temp2.re = b.re / (b.re ^ 2 + b.im ^ 2)
            temp2.im = -b.im / (b.re ^ 2 + b.im ^ 2)
            temp = a * temp2
            Return temp
        End Operator



        ''' <summary>
        ''' Divides each part by the scalar; VB's / is floating-point, so a zero divisor gives
        ''' Infinity or NaN rather than an exception.
        ''' </summary>
        Public Shared Operator /(ByVal a As Complex, ByVal b As Byte) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re / b
            temp.im = a.im / b
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Complex, ByVal b As Short) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re / b
            temp.im = a.im / b
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Complex, ByVal b As Integer) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re / b
            temp.im = a.im / b
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Complex, ByVal b As Long) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re / b
            temp.im = a.im / b
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Complex, ByVal b As Single) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re / b
            temp.im = a.im / b
            Return temp
        End Operator

        Public Shared Operator /(ByVal a As Complex, ByVal b As Double) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re / b
            temp.im = a.im / b
            Return temp
        End Operator


        ''' <summary>
        ''' Multiplies a by the reciprocal of b. Example: (1 + 2i) / (3 + 4i): |b|^2 = 25, temp2 =
        ''' 0.12 - 0.16i, and the product is 0.44 + 0.08i.
        ''' </summary>
        Public Shared Operator /(ByVal a As Complex, ByVal b As Complex) As Complex
            Dim temp As Complex = New Complex, temp2 As Complex = New Complex

            temp2.re = b.re / (b.re ^ 2 + b.im ^ 2)
            temp2.im = -b.im / (b.re ^ 2 + b.im ^ 2)
            temp = a * temp2
            Return temp
        End Operator


        ''' <summary>
        ''' True only when the imaginary part is exactly 0 and the real part exactly equals the
        ''' widened scalar, with no tolerance: Cplex(2, 0) = 2 is True but Cplex(2, 1E-17) = 2 is
        ''' False. Only a Complex on the left and a scalar on the right are overloaded.
        ''' </summary>
        Public Shared Operator =(ByVal a As Complex, ByVal b As Byte) As Boolean
            Return a.re = b And a.im = 0
        End Operator

        Public Shared Operator =(ByVal a As Complex, ByVal b As Short) As Boolean
            Return a.re = b And a.im = 0
        End Operator

        Public Shared Operator =(ByVal a As Complex, ByVal b As Integer) As Boolean
            Return a.re = b And a.im = 0
        End Operator

        Public Shared Operator =(ByVal a As Complex, ByVal b As Long) As Boolean
            Return a.re = b And a.im = 0
        End Operator

        Public Shared Operator =(ByVal a As Complex, ByVal b As Single) As Boolean
            Return a.re = b And a.im = 0
        End Operator

        Public Shared Operator =(ByVal a As Complex, ByVal b As Double) As Boolean
            Return a.re = b And a.im = 0
        End Operator


        ''' <summary>
        ''' Defined as the negation of the matching =, so the two stay consistent; VB requires these
        ''' operators in pairs.
        ''' </summary>
        Public Shared Operator <>(ByVal a As Complex, ByVal b As Byte) As Boolean
            Return Not (a = b)
        End Operator

        Public Shared Operator <>(ByVal a As Complex, ByVal b As Short) As Boolean
            Return Not (a = b)
        End Operator

        Public Shared Operator <>(ByVal a As Complex, ByVal b As Integer) As Boolean
            Return Not (a = b)
        End Operator

        Public Shared Operator <>(ByVal a As Complex, ByVal b As Long) As Boolean
            Return Not (a = b)
        End Operator

        Public Shared Operator <>(ByVal a As Complex, ByVal b As Single) As Boolean
            Return Not (a = b)
        End Operator

        Public Shared Operator <>(ByVal a As Complex, ByVal b As Double) As Boolean
            Return Not (a = b)
        End Operator

        ''' <summary>
        ''' Widening conversions let any built-in number stand where a Complex is expected without
        ''' CType, as in ImSqrt(-4).
        ''' </summary>
        Public Shared Widening Operator CType(ByVal a As Byte) As Complex
            Return Cplex(a, 0)
        End Operator

        Public Shared Widening Operator CType(ByVal a As Short) As Complex
            Return Cplex(a, 0)
        End Operator

        Public Shared Widening Operator CType(ByVal a As Integer) As Complex
            Return Cplex(a, 0)
        End Operator

        Public Shared Widening Operator CType(ByVal a As Long) As Complex
            Return Cplex(a, 0)
        End Operator

        Public Shared Widening Operator CType(ByVal a As Single) As Complex
            Return Cplex(a, 0)
        End Operator

        Public Shared Widening Operator CType(ByVal a As Double) As Complex
            Return Cplex(a, 0)
        End Operator


        ''' <summary>
        ''' Returns the real part; Imaginary below returns the imaginary part.
        ''' </summary>
        Public Shared Function ImReal(ByVal a As Complex) As Double
            Return a.re
        End Function

        Public Shared Function Imaginary(ByVal a As Complex) As Double
            Return a.im
        End Function


        ''' <summary>
        ''' Conjugate as a new instance: the imaginary part is negated and a is left unchanged.
        ''' </summary>
        Public Shared Function ImConj(ByVal a As Complex) As Complex
            Dim temp As Complex = New Complex

            temp.re = a.re
            temp.im = -a.im
            Return temp
        End Function


        ''' <summary>
        ''' Modulus from the squared parts. Example: 3 + 4i gives Sqrt(9 + 16) = 5.
        ''' </summary>
        Public Shared Function ImAbs(ByVal a As Complex) As Double
            Return Math.Sqrt(a.re ^ 2 + a.im ^ 2)
        End Function

        ''' <summary>
        ''' Angle in radians; points off the axes land in (-pi, pi), the negative real axis at pi.
        ''' </summary>
        Public Shared Function ImArg(ByVal a As Complex) As Double
            Dim temp As Double
            ' In the left half-plane Atan alone is off by pi, so the second quadrant and the
            ' negative real axis add pi and the third subtracts it. Example: -1 + 1i gives
            ' Atan(-1) + pi = 3pi/4, and -1 gives pi.
            If a.re < 0 And a.im >= 0 Then
                temp = Math.Atan(a.im / a.re) + Math.PI
            ElseIf (a.re < 0 And a.im < 0) Then
                ' Third quadrant lands in (-pi, -pi/2): -1 - 1i gives Atan(1) - pi = -3pi/4.
                temp = Math.Atan(a.im / a.re) - Math.PI
            ElseIf (a.re = 0 And a.im > 0) Then
                ' The imaginary axis is set directly to ±pi/2.
                temp = Math.PI / 2
            ElseIf (a.re = 0 And a.im < 0) Then
                temp = -Math.PI / 2
            ElseIf (a.re = 0 And a.im = 0) Then
                ' The origin gets angle 0, so ImSqrt(0) returns 0 and ImLn(0) gets a real part of
                ' -Infinity and an imaginary part of 0.
                temp = 0     '这里的处理不一样
            Else
                ' The right half-plane, including the positive real axis, where Atan already lies
                ' in (-pi/2, pi/2). Example: 1 + 1i gives pi/4. NaN parts fail every test above
                ' and fall here, giving NaN.
                temp = Math.Atan(a.im / a.re)
            End If
            Return temp
        End Function


        Public Shared Function ImSqrt(ByVal a As Complex) As Complex
            Dim temp As Complex = New Complex
            ' Principal root: square root of the modulus, half the angle. Because ImArg lies in
            ' (-pi, pi], the half-angle lies in (-pi/2, pi/2] and the real part is not negative
            ' apart from rounding. Example: 3 + 4i gives Sqrt(5) * (0.894 + 0.447i) = 2 + i; -4
            ' gives about 0 + 2i.
            temp.re = Math.Sqrt(ImAbs(a)) * Math.Cos(ImArg(a) / 2)
            temp.im = Math.Sqrt(ImAbs(a)) * Math.Sin(ImArg(a) / 2)
            Return temp
        End Function


        Public Shared Function ImExp(ByVal a As Complex) As Complex
            Dim temp As Complex = New Complex
            ' e^(x + yi) = e^x (cos y + i sin y). Example: ImExp(Cplex(0, Math.PI)) gives -1 with
            ' an imaginary part near 1.2E-16; x above about 709 overflows to Infinity.
            temp.re = Math.Exp(a.re) * Math.Cos(a.im)
            temp.im = Math.Exp(a.re) * Math.Sin(a.im)
            Return temp
        End Function


        Public Shared Function ImLn(ByVal a As Complex) As Complex
            Dim temp As Complex = New Complex
            ' Principal logarithm ln|a| + i arg(a), with the imaginary part in (-pi, pi]. Example:
            ' ImLn(-1) = 0 + pi i.
            temp.re = Math.Log(ImAbs(a))
            temp.im = ImArg(a)
            Return temp
        End Function


        Public Shared Function ImCos(ByVal a As Complex) As Complex
            Dim temp As Complex = New Complex
            ' cos(x + yi) = cos x cosh y - i sin x sinh y; Sinh and Cosh here are the outer
            ' class's shared functions. Example: ImCos(i) gives cosh 1 ≈ 1.5431 real.
            temp.re = Math.Cos(a.re) * Cosh(a.im)
            temp.im = -Math.Sin(a.re) * Sinh(a.im)
            Return temp
        End Function


        Public Shared Function ImSin(ByVal a As Complex) As Complex
            Dim temp As Complex = New Complex
            ' sin(x + yi) = sin x cosh y + i cos x sinh y. Example: ImSin(i) gives about 1.1752i.
            temp.re = Math.Sin(a.re) * Cosh(a.im)
            temp.im = Math.Cos(a.re) * Sinh(a.im)
            Return temp
        End Function


        Public Shared Function ImTan(ByVal a As Complex) As Complex
            Dim temp As Complex = New Complex
            ' Uses the Complex / Complex operator on the sine and cosine; once |a.im| is above
            ' about 710, Sinh and Cosh overflow and the quotient's parts become NaN.
            temp = ImSin(a) / ImCos(a)
            Return temp
        End Function

        '以下设置虚实部
        Public Shared Function SetReal(ByVal a As Complex, ByVal re As Double) As Complex
            ' Mutates the passed instance in place and returns that same reference, so every
            ' variable sharing it sees the change: SetImag(SetReal(z, 1), 2) changes z itself,
            ' unlike the arithmetic operators other than unary +, which build new instances.
            a.re = re
            Return a
        End Function

        ''' <summary>
        ''' Same in-place update for the imaginary part; the returned reference is a itself.
        ''' </summary>
        Public Shared Function SetImag(ByVal a As Complex, ByVal im As Double) As Complex
            a.im = im
            Return a
        End Function
    End Class    '结束复数类，与初级数学库无关

    ''' <summary>
    ''' Finds the smallest i &gt;= 0 for which a * 10^i is a whole number to within a relative
    ''' tolerance of 1E-15. Examples: 2.5 gives 1, since 25 - 25 = 0; 0.1 gives 1, since 0.1 * 10
    ''' rounds to exactly 1.0.
    ''' </summary>
    Public Shared Function NumDigitsAfterDecimalCount(ByVal a As Double) As Integer
        Dim i As Integer = 0
        ' Int floors toward minus infinity, so the first test is the distance above the floor and
        ' the second the distance below the next integer; both must exceed the tolerance to keep
        ' going. For a = 0, 0 > 0 is False and the result is 0; NaN or Infinity (Infinity -
        ' Int(Infinity) is NaN) also give 0. For finite a the loop ends by the time |a * 10^i|
        ' reaches 2^52, where every Double is whole.
        While Math.Abs(a * 10 ^ i - Int(a * 10 ^ i)) > Math.Abs(a * 10 ^ i) * 1E-15 And Math.Abs(a * 10 ^ i - Int(a * 10 ^ i) - 1) > Math.Abs(a * 10 ^ i) * 1E-15
            i = i + 1
        End While
        ' i is the number of decimal places found; 0 means a already counted as whole.
        Return i
    End Function
End Class
