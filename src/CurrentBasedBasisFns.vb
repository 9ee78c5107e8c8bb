Namespace WinDipoles
Public Class Gauss_Elimination

    ''' <summary>
    ''' Ma must be square with at least one row, and Bm and nomVar need at least Ma.Length entries.
    ''' In the result, cjo(j) is the value of variable var(j).
    ''' </summary>
    Public Shared Function Inverse_Matrix_GaussPivotTotal_only_Complex_Coeff(ByVal Ma()() As Complex, ByVal Bm() As Complex, ByVal nomVar() As Integer) As retGaussElim_soloCjo

        Dim i As Integer
        Dim j As Integer

        Dim Terminar_Eliminacion As Boolean = False
        Dim Num_Variables As Integer = 0
        Dim Cero As New Complex(0, 0)
        Dim Uno As New Complex(1, 0)
        ' Clone copies only the outer array, so the row arrays stay shared with Ma and the
        ' elimination below writes into the caller's rows.
        Dim Matr()() As Complex = Ma.Clone
        Dim resultGauss_conCompl As New retGaussElim_soloCjo
        Dim Bmct(Bm.Length - 1) As Complex
        Dim varB(nomVar.Length - 1) As Integer

        Try
            Array.Copy(nomVar, varB, nomVar.Length)


            ' Rows never move in memory; Token(p) names the physical row that sits at pivot
            ' position p.
            Dim Token(Ma.Length - 1) As Integer     'Vector int para el Intercambio de filas
            ' This is filled only up to Token.Length, so Ma(0) must have at least as many columns
            ' as Ma has rows.
            Dim Token_col(Ma(0).Length - 1) As Integer     'Vector para el Intercambio de columnas en variables
            Dim pivot As Double         'Pivot para búsqueda
            Dim pivot_fila As Integer
            Dim pivot_col As Integer

            ' Resized to the row count, so only the first Ma.Length entries of Bm are read.
            ReDim Bmct(Ma.Length - 1)       'Inicializo ocupación del vector de incógnitas

            'Inicializamos vectores de ordenamiento
            '----------------------------------

            For i = 0 To Token.Length - 1
                Token(i) = i
                Token_col(i) = i
                Bmct(i) = Bm(i)
            Next

            Dim Temp As Complex
            Dim Intercambio As Integer
            Dim Temp_int As Integer
            'Iteradores para un mejor recorrido de la matriz
            '-----------------------------------------------
            Dim l As Integer
            Dim k As Integer


            '----------------------------------

            'Empezamos la eliminación gaussiana
            '----------------------------------
            For i = 0 To Ma.Length - 2        'Diagonales de APOYO de la matriz, i columnas recorridas- diag principal casi siempre

                pivot_fila = i                      'Indicamos que nuestro PIVOTE será la fila de la diagonal principal casi siempre
                pivot_col = i
                pivot = Matr(Token(pivot_fila))(Token_col(pivot_col)).opNorm

                'Buscamos pivote máximo de la fila de la columna i
                '------------------------------------------------------
                For j = i + 1 To Bmct.Length - 1                'Búsqueda PIVOTE filas
                    ' Only column i is searched, so pivot_col always stays i and the pivoting is
                    ' by rows only. Token_col therefore remains the identity, and the column swap
                    ' below exchanges an entry with itself.
                    For k = i To i                            'Búsqueda PIVOTE columnas    --> Para factoriza basta con for k=i to i
                        ' The comparison is strict, so on equal norms the earlier row keeps the
                        ' pivot. For example, candidate norms 1, 3, 3 pick the first 3.
                        If pivot < Matr(Token(j))(Token_col(k)).opNorm Then                 'Si el elemento a buscar es mayor que la cota superior--> nuevo piv
                            pivot_fila = j                  'Guardamos orden fila del elemento mayor
                            pivot_col = k                   'Guardamos orden columna del elemento mayor
                            pivot = Matr(Token(j))(Token_col(k)).opNorm
                        End If
                    Next
                Next

                'Si no son iguales intercambiamos filas!
                If Not (pivot_fila = i) OrElse Not (pivot_col = i) Then

                    'Intercambio de fila
                    Intercambio = Token(pivot_fila)                 'Guardo fila de Pivote
                    Token(pivot_fila) = Token(i)                    'Paso fila de la diagonal principal a la de Pivote mayor
                    Token(i) = Intercambio                          'Muevo fila Pivote Mayor(Antigua datos diag prpal) a puesto inicial fila diag ppal

                    'Intercambio de columna
                    Temp_int = Token_col(pivot_col)
                    Token_col(pivot_col) = Token_col(i)
                    Token_col(i) = Temp_int


                End If

                'Una vez Organizado pivot empezamo a eliminar los coef de las incgnitas (cero) que seguirn a la diag. principal
                For j = i + 1 To Bmct.Length - 1                    'Columnas

                    'GUARDAMOS EL VALOR DE LA COLUMNA  Pj/Pi --> a[l][i] / a[i][i]  --> l=fila   i=columna para fq en el punto 8.2.1
                    Temp = Matr(Token(j))(Token_col(i))

                    ' This is written as an exact zero rather than computed, because the update
                    ' loop below starts at column i+1 and never revisits column i.
                    Matr(Token(j))(Token_col(i)) = Cero            'metemos cero directamente en la columna BAJO LA DIAG principal

                    'Si temp no es cero recorremos la misma fila que estamos tratando con la ecuacion del Vector Mientras tanto
                    'vamos restando a existente en la matriz a[fila][columna]-a[i][columna]*Factor_eq_paso ( temp)
                    'tenemos que multiplicar el elemento eq anterior ppal por el valor encontrado en la columna bajo la ppla(nuevo 0)
                    'PAra que se dé esto tenemos obviamente que recorrernos toda la fila a partir de la diag prpal.
                    If Not (Matr(Token(i))(Token_col(i)).esCero) Then

                        ' Multiplier: a pivot of 2 and an entry of 4 give Temp = 2, so row j
                        ' becomes row j minus 2 × the pivot row. With a zero pivot, the row is
                        ' left unchanged apart from the zero just written.
                        Temp = Temp / Matr(Token(i))(Token_col(i))


                        ' A zero multiplier would subtract nothing, so the row and its right-hand
                        ' side are skipped.
                        If Not (Temp.esCero) Then
                            'K recorre filas, wl recorrer columnas --> No incluimos k=i pq ya hemos metido el Cero
                            'wr(i) no se incluye pq en la linea de arriba ya se ha hecho la resta, ahora si se repite eso le cambiariamos el valor
                            'por eso empezamos en i+1
                            For k = i + 1 To Bmct.Length - 1            'Recorremos FILAS a partir de la fila ppal hasta el final del vector
                                Matr(Token(j))(Token_col(k)) = Matr(Token(j))(Token_col(k)) - (Matr(Token(i))(Token_col(k)) * Temp)       'Por cada fila se recorre el Vect de columnas


                            Next

                            'Aplicamos el AMPLIADO BMct EN funcion del factor de paso temp
                            Bmct(Token(j)) = Bmct(Token(j)) - (Bmct(Token(i)) * Temp)

                        End If
                    End If
                Next

            Next

            'Empezamos sustitucion remontante para funciones por debajo de 10
            '----------------------------------
            resultGauss_conCompl.cjo = New Complex(Bmct.Length - 1) {}
            Dim varOrd(Bmct.Length - 1) As Integer

            ' Back substitution runs from the last pivot position: x(j) = (b(j) − Σ a(j,i)·x(i)
            ' for i > j) / a(j,j), using values already solved for the positions after j.
            For j = Bmct.Length - 1 To 0 Step -1

                ' The right-hand side is read through Token because Bmct was updated at physical
                ' row indices.
                resultGauss_conCompl.cjo(j) = New Complex(Bmct(Token(j)))

                'Columnas DESDE ULTIMA FILA
                For i = Bmct.Length - 1 To j + 1 Step -1

                    Temp = Matr(Token(j))(Token_col(i))          'OJO con la j que está sin TRASPUESTA

                    If Not (Temp.esCero) Then
                        'Solución i-esima Ai*Xi Conocida que se resta al vector resultado
                        resultGauss_conCompl.cjo(j) -= Temp * resultGauss_conCompl.cjo(i)
                    End If

                Next

                ' A zero pivot gives 0 for that unknown instead of a division, so a singular
                ' system still returns a full set of values.
                If Not (Matr(Token(j))(Token_col(j)).esCero) Then
                    'Acabamos la sustitución de las j-sima unknow que nos queda
                    resultGauss_conCompl.cjo(j) /= Matr(Token(j))(Token_col(j))
                Else
                    resultGauss_conCompl.cjo(j) = Cero
                End If

                ' This maps position j back to the caller's variable number; with Token_col as the
                ' identity, it is nomVar(j).
                varOrd(j) = varB(Token_col(j))      'OJO con la Ycct porq c no cambia invertimos orden de filas(Token) y luego refiriendonos
                'a los correspondientes vectores con index j-esimo lo que hacemos es recorrer
                'las columnas ya diagonalizadas

            Next

            resultGauss_conCompl.var = varOrd

        Catch ex As Exception
            ' Any failure in the block, such as an index out of range from mismatched sizes,
            ' surfaces as this message without the original exception attached.
            Throw New Exception("Inverse matrix: n/a")
        End Try

        Return resultGauss_conCompl

    End Function

    ''' <summary>
    ''' Same algorithm on Matrix data, reading and writing only the constant coefficient cf(0) of
    ''' each polynomial entry.
    ''' </summary>
    Public Shared Function Inverse_Matrix_GaussPivotTotal(ByVal Ma As Matrix, ByVal Bm As Matrix, ByVal nomVar() As Integer) As retGaussElim_Mtx

        Dim i As Integer
        Dim j As Integer

        Dim Terminar_Eliminacion As Boolean = False
        Dim Num_Variables As Integer = 0

        Dim Cero As New Complex(0, 0)
        Dim Uno As New Complex(1, 0)
        Dim Matr As New Matrix(Ma)
        Dim resultGauss_conCompl As New retGaussElim_Mtx

        ' The equation count is taken from Bm, one vVect per equation.
        Dim ColVect As Integer = Bm.vVect.Length
        ' Column count of Ma, taken from the first row. It must be at least ColVect, since
        ' Token_col is filled up to Token.Length.
        Dim filas As Integer = Ma.vVect(0).vPoly.Length
        Dim BmAux As New Matrix(Bm)
        Dim varB(nomVar.Length - 1) As Integer


        Try
            Array.Copy(nomVar, varB, nomVar.Length)

            Dim Token(ColVect - 1) As Integer     'Vector int para el Intercambio de filas
            Dim Token_col(filas - 1) As Integer     'Vector para el Intercambio de columnas en variables
            Dim pivot As Double         'Pivot para búsqueda
            Dim pivot_fila As Integer
            Dim pivot_col As Integer


            For i = 0 To Token.Length - 1
                Token(i) = i
                Token_col(i) = i
            Next

            Dim Temp As Complex

            Dim Intercambio As Integer
            Dim Temp_int As Integer

            'Iteradores para un mejor recorrido de la matriz
            '-----------------------------------------------
            Dim l As Integer
            Dim k As Integer


            '----------------------------------

            'Empezamos la eliminación gaussiana
            '----------------------------------
            For i = 0 To ColVect - 2        'Diagonales de APOYO de la matriz, i columnas recorridas- diag principal casi siempre

                pivot_fila = i                      'Indicamos que nuestro PIVOTE será la fila de la diagonal principal casi siempre
                pivot_col = i
                pivot = Matr.vVect(Token(pivot_fila)).vPoly(Token_col(pivot_col)).cf(0).opNorm

                'Buscamos pivote máximo de la fila de la columna i
                '------------------------------------------------------
                For j = i + 1 To ColVect - 1                'Búsqueda PIVOTE filas
                    For k = i To i                            'Búsqueda PIVOTE columnas    --> Para factoriza basta con for k=i to i
                        ' As in the complex version, only column i is searched, so Token_col stays
                        ' the identity and varOrd(i) equals nomVar(i).
                        If pivot < Matr.vVect(Token(j)).vPoly(Token_col(k)).cf(0).opNorm Then                 'Si el elemento a buscar es mayor que la cota superior--> nuevo piv
                            pivot_fila = j                  'Guardamos orden fila del elemento mayor
                            pivot_col = k                   'Guardamos orden columna del elemento mayor
                            pivot = Matr.vVect(Token(j)).vPoly(Token_col(k)).cf(0).opNorm
                        End If
                    Next
                Next

                'Si no son iguales intercambiamos filas!
                If Not (pivot_fila = i) OrElse Not (pivot_col = i) Then

                    'Intercambio de fila
                    Intercambio = Token(pivot_fila)                 'Guardo fila de Pivote
                    Token(pivot_fila) = Token(i)                    'Paso fila de la diagonal principal a la de Pivote mayor
                    Token(i) = Intercambio                          'Muevo fila Pivote Mayor(Antigua datos diag prpal) a puesto inicial fila diag ppal

                    'Intercambio de columna
                    Temp_int = Token_col(pivot_col)
                    Token_col(pivot_col) = Token_col(i)
                    Token_col(i) = Temp_int

                End If

                'Una vez Organizado pivot empezamos a eliminar los coef de las incgnitas (cero) que seguirn a la diag. principal
                For j = i + 1 To ColVect - 1                    'Columnas

                    'GUARDAMOS EL VALOR DE LA COLUMNA  Pj/Pi --> a[l][i] / a[i][i]  --> l=fila   i=columna para fq en el punto 8.2.1
                    Temp = Matr.vVect(Token(j)).vPoly(Token_col(i)).cf(0)
                    ' Set to exact zero because the update loop starts at column i+1.
                    Matr.vVect(Token(j)).vPoly(Token_col(i)).cf(0) = Cero            'metemos cero directamente en la columna BAJO LA DIAG principal

                    'Si temp no es cero recorremos la misma fila que estamos tratando con la ecuacion del Vector Mientras tanto
                    'vamos restando a existente en la matriz a[fila][columna]-a[i][columna]*Factor_eq_paso ( temp)
                    'tenemos que multiplicar el elemento eq anterior ppal por el valor encontrado en la columna bajo la ppla(nuevo 0)
                    'PAra que se dé esto tenemos obviamente que recorrernos toda la fila a partir de la diag prpal.
                    If Not (Matr.vVect(Token(i)).vPoly(Token_col(i)).cf(0).esCero) Then
                        ' Multiplier of the entry over the pivot; a zero pivot leaves the row
                        ' unchanged apart from the zero just written.
                        Temp = Temp / Matr.vVect(Token(i)).vPoly(Token_col(i)).cf(0)


                        If Not (Temp.esCero) Then
                            'K recorre filas, wl recorrer columnas --> No incluimos k=i pq ya hemos metido el Cero
                            'wr(i) no se incluye pq en la linea de arriba ya se ha hecho la resta, ahora si se repite eso le cambiariamos el valor
                            'por eso empezamos en i+1
                            For k = i + 1 To ColVect - 1            'Recorremos FILAS a partir de la fila ppal hasta el final del vector
                                ' Only cf(0) takes part; any higher coefficients of the
                                ' polynomials are left as they were.
                                Matr.vVect(Token(j)).vPoly(Token_col(k)).cf(0) = Matr.vVect(Token(j)).vPoly(Token_col(k)).cf(0) - (Matr.vVect(Token(i)).vPoly(Token_col(k)).cf(0) * Temp)       'Por cada fila se recorre el Vect de columnas


                            Next

                            'Aplicamos el AMPLIADO BMct EN funcion del factor de paso
                            BmAux.vVect(Token(j)).vPoly(0).cf(0) = BmAux.vVect(Token(j)).vPoly(0).cf(0) - (BmAux.vVect(Token(i)).vPoly(0).cf(0) * Temp)

                        End If
                    End If
                Next

            Next

            'Empezamos sustitucion remontante para funciones por debajo de 10
            '----------------------------------

            resultGauss_conCompl.mtx.vVect = New Vector(ColVect - 1) {}
            ' Each result entry is built as one polynomial with one zero coefficient, so that
            ' cf(0) can be assigned during back substitution.
            For i = 0 To ColVect - 1
                resultGauss_conCompl.mtx.vVect(i).vPoly = New Polynomial(0) {}
                resultGauss_conCompl.mtx.vVect(i).vPoly(0).cf = New Complex(0) {}
                resultGauss_conCompl.mtx.vVect(i).vPoly(0).cf(0) = New Complex(Cero)
            Next

            Dim varOrd(ColVect - 1) As Integer

            For i = ColVect - 1 To 0 Step -1

                ' The right-hand side is the first polynomial's constant term of Bm row Token(i).
                resultGauss_conCompl.mtx.vVect(i).vPoly(0).cf(0) = New Complex(BmAux.vVect(Token(i)).vPoly(0).cf(0))

                'Columnas DESDE ULTIMA FILA
                For j = ColVect - 1 To i + 1 Step -1

                    Temp = Matr.vVect(Token(i)).vPoly(Token_col(j)).cf(0)          'OJO con la j que está sin TRASPUESTA

                    If Not (Temp.esCero) Then
                        'Solución i-esima Ai*Xi Conocida que se resta al vector resultado
                        resultGauss_conCompl.mtx.vVect(i).vPoly(0).cf(0) -= Temp * resultGauss_conCompl.mtx.vVect(j).vPoly(0).cf(0)
                    End If

                Next

                ' A zero pivot gives 0 for this unknown rather than a division.
                If Not (Matr.vVect(Token(i)).vPoly(Token_col(i)).cf(0).esCero) Then
                    'Acabamos la sustitución de las j-sima unknow que nos queda
                    resultGauss_conCompl.mtx.vVect(i).vPoly(0).cf(0) /= Matr.vVect(Token(i)).vPoly(Token_col(i)).cf(0)
                Else
                    resultGauss_conCompl.mtx.vVect(i).vPoly(0).cf(0) = Cero
                End If

                varOrd(i) = varB(Token_col(i))      'OJO con la Ycct porq c no cambia invertimos orden de filas(Token) y luego refiriendonos
                'a los correspondientes vectores con index j-esimo lo que hacemos es recorrer
                'las columnas ya diagonalizadas

            Next

            resultGauss_conCompl.var = varOrd
        Catch ex As Exception
            ' Any failure is rethrown as this generic message without the original exception
            ' attached.
            Throw New Exception("Inverse matrix: n/a")
        End Try

        Return resultGauss_conCompl

    End Function

End Class


''' <summary>
''' cjo(j) is the solution for variable var(j); both arrays hold one entry per equation.
''' </summary>
Public Class retGaussElim_soloCjo
    Public cjo() As Complex = New Complex() {},
    var() As Integer = New Integer() {}
End Class
''' <summary>
''' Row i of mtx holds the solution for variable var(i) in vPoly(0).cf(0).
''' </summary>
Public Class retGaussElim_Mtx
    Public mtx As Matrix
    Public var() As Integer = New Integer() {}
End Class

End Namespace
