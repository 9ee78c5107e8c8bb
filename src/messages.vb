Namespace WinDipoles
''' <summary>
''' Shared lookup only, with no instance state. All texts are compiled in, so a message changes only
''' by editing each language block below. A new language needs its own Case in the outer Select
''' placed before the English Case Else.
''' </summary>
Public Class messages
    ''' <summary>
    ''' A fixed array of 100 entries, indices 0 to 99. Because it is Shared, all windows see one
    ''' copy, and because it is Public, any code can write to it. Neither msg overload reads or
    ''' writes it. Every text they return comes from the literals in the Select blocks below, so
    ''' filling or changing an entry here does not alter any result of msg.
    ''' </summary>
    Public Shared msgs(99) As String
    ''' <summary>
    ''' One language code per window, indexed by the window number passed as nID. The bound of 9999
    ''' is the largest number that can be passed without an exception. Codes the lookup recognises
    ''' are "ca", "fr", "es", "it", "pt", "nl" and "de"; every other value means English.
    ''' </summary>
    Public Shared idioma(9999) As String
    ''' <summary>
    ''' Short form for error texts: same lookup, with the error number always appended.
    ''' buscant_error is the only exception.
    ''' </summary>
    Public Shared Function msg(ByVal nID As Integer, ByVal i As Integer) As String
        ' This call goes to the three-argument overload, not back to this one, because Visual
        ' Basic picks between overloads by argument count. Passing True fixes the suffix on, so
        ' through this form even a label comes back numbered. For example, in an English window,
        ' asking for E.close returns "Close (Err.#:" followed by that id's value and ")". The rule
        ' that nID must lie in 0..9999 applies here unchanged.
        Return msg(nID, i, True)
    End Function
    ''' <summary>
    ''' Returns the text for message id i in the language chosen for window nID. Placeholders come
    ''' back untouched: "{0}" to "{2}" for String.Format, and "@@" and "##" as literal markers.
    ''' Filling them is left to whoever receives the string. Set dspNumError to False for labels and
    ''' menu texts that must not carry the error number.
    ''' </summary>
    Public Shared Function msg(ByVal nID As Integer, ByVal i As Integer, ByVal dspNumError As Boolean) As String
        ' r gets a value on every path only because each inner Select ends in Case Else. A new
        ' language block needs one too. Without it, an unmatched id would leave r as Nothing, and
        ' with the suffix on, the result would be the suffix alone.
        Dim r As String
        ' idioma is read before the nID = 0 test, so nID must lie in 0..9999 even when the answer
        ' will be English anyway. A negative or larger window number raises
        ' IndexOutOfRangeException here rather than falling back to English.
        Dim lang As String = idioma(nID)
        ' Window 0 always gets English, whatever idioma(0) holds. This overrides the lookup above
        ' rather than skipping it, so idioma(0) is still read.
        If nID = 0 Then lang = "en"
        ' Codes are compared against the lowercase two-letter values below. Any other code,
        ' including an idioma entry that was never set, drops to the English block at the end
        ' instead of raising an error.
        Select Case lang
            ' Catalan block, reached only when idioma(nID) is exactly "ca" and nID is not 0. Its
            ' texts are literals of its own, not copies of the English ones, so a wording change
            ' made in any other block never reaches them. The reverse also holds: editing a
            ' Catalan text leaves every other language as it was.
            Case "ca"
                Select Case i
                    ' Every language block tests i against the same ids in the same order. Since
                    ' the first matching Case wins, two ids that ever share a value would both
                    ' show the earlier one's text in every language.
                    Case E.p_l
                        ' p_l, calcular_p and just_x each limit input to the single variable x,
                        ' with three separate texts. Which wording the user sees depends only on
                        ' which id the caller passes. Nothing derives one text from another, so
                        ' the three are kept in step by hand across all eight blocks.
                        r = "Error. L'aproximació de funcions només es realitza amb una variable (variable x)."
                    Case E.var_x
                        r = "Una i només una variable pels gràfics."
                    Case E.falta_un_operand
                        ' falta_un_operand and falta_operand are separate ids with separate texts,
                        ' and in every block the second adds a division-by-zero clause. Passing
                        ' one id instead of the other at a call site changes the wording in all
                        ' languages at once, and the suffix number changes with it.
                        r = "Error: manca un operand."
                    Case E.falta_p_c
                        ' falta_p_c and falta_p_o mirror each other, closing versus opening. In
                        ' each block @@ sits before the parenthesis noun, so whatever replaces it
                        ' reads as a count. Worked example: in the English form of falta_p_c, with
                        ' @@ replaced by 2 and the suffix off, the result is "Error. Missing 2 a
                        ' closing parenthesis (or excessive opening parentheses)."
                        r = "Error. Manca(n) @@ parèntesi de tancament (o sobra algun d'obertura)."
                    Case E.falta_p_o
                        r = "Error. Manca(n) @@ paréntesi d'obertura (o sobra algun de tancament)."
                    ' buscant_error is the one id that never gets the "(Err.#:n)" suffix, in any
                    ' language, even when dspNumError is True.
                    Case E.buscant_error
                        r = "Trobat un error a f(x) o a les 'constants/defs.'. Si us plau, reviseu."
                    Case E.trobat_coma_punt_coma
                        ' A text with no {n} slot, like this one, passes through String.Format
                        ' unchanged, and extra arguments are ignored rather than raising an error.
                        ' The ',' and ';' in it are plain characters and need no escaping. A
                        ' literal '{' or '}' added to any text here would have to be doubled to
                        ' survive String.Format.
                        r = "Trobada una coma (,) o un punt i coma (;) a f(x) (només vàlids per a interpolació: vegis les notes)"
                    Case E.e_notacio_cientif
                        ' Length varies sharply by language for this id. The English and
                        ' Portuguese texts add an example using 3e-5 and the value of exp(1),
                        ' while most of the others are one short sentence. A dialog or label sized
                        ' to fit one language's result can therefore clip or wrap another's.
                        r = "Error. No es permès usar 'e' com a variable."
                    Case E.fun_buida
                        r = "Funció buida."
                    Case E.no_rels
                        r = "No s'ha pugut trobar les rels."
                    Case E.calcular_p
                        r = "Només es pot fer us de la variable 'x' a f(x) per a obtenir p(x)"
                    Case E.no_mig_signe
                        ' The quoted '=', '>' and '<' are plain characters, not tags like the <br>
                        ' and <b> in other texts. msg does no HTML escaping of its own, so the
                        ' string goes out exactly as written, with only the suffix appended.
                        r = "Error. No es permès utilitzar '=', '>' o '<'."
                    Case E.funcio_recursiva
                        ' @@ marks where a variable's name reads. Its place in the sentence
                        ' differs by language: mid-sentence here and in Italian, at the end in the
                        ' Portuguese, Dutch, German and English texts. Because @@ is a marker and
                        ' not a positional slot, a translation can move it freely. A plain Replace
                        ' would fill every @@ in a text with one value, and trobat_error uses a
                        ' separate ## for its second value.
                        r = "Error. Variable @@ anidada recursivament."
                    Case E.falta_operador
                        r = "Error: manca un operador (+,-,/,*, etc.)."
                    Case E.falta_operand
                        r = "Error: manca un operand o divisió per zero."
                    Case E.trobat_error
                        ' trobat_error holds two literal markers, '@@' and '##', and an HTML <br>.
                        ' Nothing in this class replaces them, so every translation has to keep
                        ' both markers and the break for the caller's text to line up.
                        r = "Error. Trobat '@@'.<br>(codi ##)"
                    Case E.arg_no_valid
                        ' In every block @@ sits inside single quotes, so the value put there
                        ' shows up quoted. Worked example: in the English form, with @@ replaced
                        ' by sqrt and the suffix off, the result is "Error: argument in function
                        ' 'sqrt' isn't valid."
                        r = "Error: l'argument a '@@' no es vàlid."
                    Case E.trobat_error_punt
                        ' One slot, {0}, filled by String.Format. Worked example:
                        ' String.Format(text, 3) on the Catalan form gives "Trobat un error al
                        ' punt 3." The argument can be any object. String.Format uses its string
                        ' form, and braces inside that inserted text are not read as further
                        ' slots.
                        r = "Trobat un error al punt {0}."
                    Case E.just_x
                        r = "Només es pot fer us de la variable 'x' per a obtenir p(x)"
                    Case E.only_one_equal_sign
                        r = "Error. Només s'admet un signe igual '='."
                    Case E.real_solutions
                        ' real_solutions, ComplexOld_roots and root end in a colon with no
                        ' sentence after it, so they read as headings for values placed after
                        ' them. Fetched through the two-argument overload, each heading carries
                        ' the suffix right after the colon, for example "Solucions reals: (Err.#:"
                        ' plus the id and ")". Passing False returns the heading alone.
                        r = "Solucions reals:"
                    Case E.root
                        ' root combines the heading colon with the @@ marker. Worked example: in
                        ' the English form, with @@ replaced by 1 and the suffix off, the result
                        ' is "Root 1:". The German form keeps a trailing space and gives
                        ' "Nullstelle 1: ".
                        r = "Rel @@:"
                    ' Three composite-format slots, in this order: interval start, interval end,
                    ' point count. Worked example: String.Format(text, -1, 1, 20) gives
                    ' "Aproximació polynòmica a l'interval [-1,1]. (20 punts)". All translations
                    ' of polyold_approximation and interval use exactly {0}, {1} and {2}. A
                    ' translation that added {3} would make String.Format throw FormatException
                    ' when called with three arguments. A translation that dropped one slot would
                    ' just leave that argument out of the text.
                    Case E.polyold_approximation
                        r = "Aproximació polynòmica a l'interval [{0},{1}]. ({2} punts)"
                    Case E.decimal_point
                        r = "Fes us del punt '.' com a separdor decimal (i no la coma)."
                    Case E.not_defined_function
                        ' One {0} slot for the point where the function fails. Worked example:
                        ' String.Format(text, 0) on this form gives "La funció no es pas definida
                        ' a 0". With the suffix on, the number follows after a space: "...
                        ' definida a 0 (Err.#:" plus the id and ")".
                        r = "La funció no es pas definida a {0}"
                    Case E.ComplexOld_roots
                        r = "Rels ComplexOldes:"
                    Case E.or_division_by_zero
                        ' This is a fragment, not a sentence: it begins with a space and dots so
                        ' it can follow another text directly. Joined after falta_un_operand with
                        ' the suffix off on both parts, the English forms give "Error: missing an
                        ' operand. ...or division by zero." If both parts come through the
                        ' two-argument overload, each keeps its own suffix, and the first number
                        ' lands in mid-sentence.
                        r = " ... o divisió per zero."
                    Case E.please_separe_by_semicolon
                        r = "Sis plau, separeu les 'substitucions' per punt i coma (;)."
                    Case E.division_by_zero
                        ' division_by_zero is the standalone counterpart of or_division_by_zero.
                        ' It is a full sentence with no leading space, returned as written plus
                        ' the optional suffix.
                        r = "Divisió per zero."
                    ' The literal 39 shares this text with error_found_in_subsAc, and the same
                    ' pairing is repeated in every language block, so change them together. Select
                    ' Case takes the first Case that matches. An id above this line whose value is
                    ' 39 keeps its own text, and an id equal to 39 listed below would never be
                    ' reached. The suffix then shows 39 as the number, not the value of
                    ' error_found_in_subsAc.
                    Case E.error_found_in_subsAc, 39
                        r = "Trobat un error a la capça de cnts./definicions. Si us plau, reviseu."
                    Case E.diferent_arguments
                        r = "Error. Arguments diferents."
                    Case E.no_valid
                        ' no_valid and not_comprised both end in a single {0}. Worked example:
                        ' String.Format(text, "abc") on this form gives "No es vàlid: abc". An
                        ' argument that itself contains '{' or '}' is inserted as it is, because
                        ' String.Format does not parse the values it inserts.
                        r = "No es vàlid: {0}"
                    Case E.value_out_of_range
                        r = "Valor fora de rang."
                    Case E.deep_error
                        ' The '<b>^</b>' markup is part of the string and is returned as is, like
                        ' the '<br>' in other texts. Translations keep the tags and the worked
                        ' example "(x+1)^2" so the same rendering applies in every language.
                        r = "Error. x (o un nombre o expressió) tenen que precedir a '<b>^</b>' y necessita un exponent enter. Exemple: (x+1)^2"
                    Case E.polyold_approx
                        ' Three texts share the polynomial-approximation theme: polyold_approx,
                        ' polyold_approximationMiniTitle and polyold_approximation. Only the last
                        ' has slots, so only it needs String.Format. The other two contain no
                        ' braces and can be shown directly.
                        r = "Aproximació polynòmica a la Calculadora Polinòmica."
                    Case E.interval
                        ' These are the same three slots as polyold_approximation, without the
                        ' leading title. String.Format without a provider formats numbers in the
                        ' current culture. So String.Format(text, 0, 2.5, 10) gives "Interval
                        ' [0,2.5]. (10 punts)" where '.' is the decimal separator, but "Interval
                        ' [0,2,5]. (10 punts)" where ',' is, because the comma between the slots
                        ' is a literal.
                        r = "Interval [{0},{1}]. ({2} punts)"
                    ' Starts with a dash rule and an HTML break, so this text begins on a new line
                    ' when joined after other output. The English, Dutch and German blocks use
                    ' three dashes, the others five.
                    Case E.try_another_interval
                        r = "-----<br>(Potser, intenti altre interval/punts.)"
                    Case E.polyold_approximationMiniTitle
                        r = "Aproximació polynòmica."
                    Case E.please_wait
                        r = "Sis plau, espereu ..."
                    Case E.singular_MatrixOld
                        ' singular_MatrixOld, matrixold_square and pass_linear carry no markers or
                        ' slots. In every block they come back exactly as written plus the
                        ' optional suffix, so no Replace or String.Format step applies to them.
                        r = "Matriu singular"
                    Case E.matrixold_square
                        r = "Matriu pas quadrada."
                    Case E.pass_linear
                        r = "Equació pas lineal."
                    ' Three labels joined by '|', in the order hexadecimal, octal, binary. Every
                    ' language keeps that order and count, so splitting on '|' gives the same
                    ' position for each base whatever the language. A translated label must not
                    ' contain '|' itself.
                    Case E.hex_oct_bin_menu
                        r = "hexadecimal|octal|binari"
                    Case E.missing_parenthesis
                        ' Unlike falta_p_c and falta_p_o, missing_parenthesis has no @@ in any
                        ' block. It names no count and has nothing to fill, so it can be shown as
                        ' returned.
                        r = "Mancan parèntesis."
                    Case E.not_comprised
                        r = "No contemplat: {0}"
                    Case E.more
                        r = "Més..."
                    Case E.close
                        r = "Tancar."
                    ' Single slot: {0} takes the maximum point count. Worked example:
                    ' String.Format(text, 50) gives "Màx. 50 punts."
                    Case E.max_N_points
                        r = "Màx. {0} punts."
                    Case E.function_definition
                        ' function_definition and diferent_arguments are distinct ids. In Catalan
                        ' their texts differ ("nombre d'arguments diferent" against "Arguments
                        ' diferents"), but in the Dutch and German blocks they are word for word
                        ' the same.
                        r = "Error, nombre d'arguments diferent."
                    ' An unknown id, or one with no Case in this block, returns this bare word.
                    ' With the suffix on, the number is then the only thing that tells such
                    ' results apart.
                    Case Else
                        r = "Error."
                End Select

            ' French block. Select Case compares the whole code string, so a value such as
            ' "fr-FR", or "fr" with a stray space, never reaches this Case and gets the English
            ' texts instead. For a window to get these texts, its idioma entry has to hold the
            ' bare two-letter code.
            Case "fr"
                Select Case i
                    Case E.p_l
                        r = "Erreur. L'approximation de fonctions seulement ce réalise avec une variable (variable x)."
                    Case E.var_x
                        r = "Une et seulement une variable pour les graphiques."
                    Case E.falta_un_operand
                        r = "Erreur: manque un operand."
                    Case E.falta_p_c
                        r = "Erreur. Manque @@ parènthese(s) de fermeture (ou il y a en trops d'ouverture)."
                    Case E.falta_p_o
                        r = "Erreur. Manque @@ parènthese(s) d'ouverture (ou il y a en trops de fermeture)."
                    Case E.buscant_error
                        r = "Trouver une erreur à f(x) ou les 'sustitutions'. S'il vous plait, révisez."
                    Case E.trobat_coma_punt_coma
                        r = "Trouver une virgule (,) ou un point-virgule (;) à f(x) (seulement valides pour interpolation;)."
                    Case E.e_notacio_cientif
                        r = "Erreur. N'est pas permit d'user 'e' comme variable."
                    Case E.fun_buida
                        r = "Function vide."
                    Case E.no_rels
                        r = "Pas possible de trouver les racines."
                    Case E.calcular_p
                        r = "Seulement on peut faire servir de la variable 'x' à f(x) pour obtenir p(x)"
                    Case E.no_mig_signe
                        r = "Erreur. N'est pas permit d'utiliser '=', '>' ou '<'."
                    Case E.funcio_recursiva
                        r = "Erreur. Variable @@ dans un nid de boucles recursive."
                    Case E.falta_operador
                        r = "Erreur: manque un operateur (+,-,/,*, etc.)."
                    Case E.falta_operand
                        r = "Erreur: manque un operand ou division par zéro."
                    Case E.trobat_error
                        r = "Erreur: trouver '@@'.<br>(code ##)"
                    Case E.arg_no_valid
                        r = "Erreur: argument à '@@' n'est pas valide."
                    Case E.trobat_error_punt
                        r = "Trouver une erreur a le point {0}."
                    Case E.just_x
                        r = "Erreur: seulement on peut faire servir de la variable 'x' pour obtenir p(x)."
                    Case E.only_one_equal_sign
                        r = "Erreur: seulement on peut faire servir un '='."
                    Case E.real_solutions
                        r = "Solutions réels:"
                    Case E.root
                        r = "Racine @@:"
                    Case E.polyold_approximation
                        r = "Approximation polynôme a [{0},{1}]. ({2} points)"
                    Case E.decimal_point
                        r = "Utiliser le point '.' de séparateur décimal (et pas la virgule)."
                    Case E.not_defined_function
                        r = "La fonction n'est pas définie en {0}"
                    Case E.ComplexOld_roots
                        r = "Racines ComplexOldes:"
                    Case E.or_division_by_zero
                        r = " ...ou division par zero."
                    Case E.please_separe_by_semicolon
                        r = "S'il vous plaît, séparez les 'sustitutions' avec des point-virgule (;)."
                    Case E.division_by_zero
                        r = "Division par zero."
                    Case E.error_found_in_subsAc, 39
                        r = "Trouver une erreur à les sustitutions. S'il vous plait, révisez."
                    Case E.diferent_arguments
                        r = "Erreur. Arguments differents."
                    Case E.no_valid
                        r = "N'est pas valide: {0}"
                    Case E.value_out_of_range
                        r = "Erreur. La valeur est sans gamme."
                    Case E.deep_error
                        r = "Erreur. x (ou un nombre, ou une expression) doit précéder '<b>^</b>' et un nombre entier d'exposant. Exemple: (x+1)^2"
                    Case E.polyold_approx
                        r = "Approximation a la Calculatrice polynôme"
                    Case E.interval
                        r = "Interval [{0},{1}]. ({2} points)"
                    Case E.try_another_interval
                        r = "-----<br>(Peut-être, essayer un outre interval/points.)"
                    Case E.polyold_approximationMiniTitle
                        r = "Approximation."
                    Case E.please_wait
                        r = "Attendez, s'il vous plait ..."
                    Case E.singular_MatrixOld
                        r = "Matrice singulière."
                    Case E.matrixold_square
                        r = "Matrice pas carré."
                    Case E.pass_linear
                        r = "Équation pas linéare."
                    Case E.hex_oct_bin_menu
                        r = "hexadécimal|octal|binaire"
                    Case E.missing_parenthesis
                        r = "Manque parèntheses."
                    Case E.not_comprised
                        r = "Non couvert: {0}"
                    Case E.more
                        r = "Plus..."
                    Case E.close
                        r = "Fermer."
                    Case E.max_N_points
                        r = "Max. {0} points."
                    Case E.function_definition
                        r = "Erreur, nombre d'arguments différent."
                    Case Else
                        ' French generic word. Each block has its own: "Error." for Catalan,
                        ' Spanish and English, "Erreur." here, "Errore." for Italian, "Erro." for
                        ' Portuguese, "Fout." for Dutch and "Fehler." for German. Worked example:
                        ' if 999 matches no Case, a French window gets "Erreur. (Err.#:999)", or
                        ' just "Erreur." with the suffix off.
                        r = "Erreur."
                End Select


            ' Spanish block, exact code "es". Its generic "Error." is the same as the Catalan and
            ' English one. So for an id with no Case, the returned text alone cannot show which of
            ' those three languages was chosen; only the suffix number carries information.
            Case "es"
                Select Case i
                    Case E.p_l
                        r = "Error. La aproximación de funciones sólo se realiza con una variable (variable x)."
                    Case E.var_x
                        r = "Una y sólo una variable para los gráficos."
                    Case E.falta_un_operand
                        r = "Error: falta un operando."
                    Case E.falta_p_c
                        r = "Error. Falta(n) @@ paréntesis de cierre (ó sobra algún paréntesis de apertura)."
                    Case E.falta_p_o
                        r = "Error. Falta(n) @@ paréntesis de apertura (ó sobra algún paréntesis de cierre)."
                    Case E.buscant_error
                        r = "Hallado un error en f(x) o en las 'ctes./definiciones'. Por favor, revise."
                    Case E.trobat_coma_punt_coma
                        r = "Hallada una coma (,) o un punto y coma (;) en f(x) (sólo válidas para interpolción; véanse las notas)"
                    Case E.e_notacio_cientif
                        r = "Error. No se permite el uso de 'e' como variable."
                    Case E.fun_buida
                        r = "Función vacía."
                    Case E.no_rels
                        r = "No se pudieron hallar las raíces."
                    Case E.calcular_p
                        r = "Sólo se puede emplear 'x' como variable, en f(x), para obtener p(x)"
                    Case E.no_mig_signe
                        r = "Error. No se permite el uso de '=', '>' ó '<'."
                    Case E.funcio_recursiva
                        r = "Error. Variable @@ anidada recursivamente."
                    Case E.falta_operador
                        r = "Error: falta un operador (+,-,/,*, etc.)."
                    Case E.falta_operand
                        r = "Error: falta un operando ó división por cero."
                    Case E.trobat_error
                        ' As in every block, '@@' is quoted, and ## follows the word for code
                        ' inside parentheses after the <br>. Worked example: with @@ replaced by x
                        ' and ## by 7, the result is "Error: hallado 'x'.<br>(código 7)", followed
                        ' by the suffix when it is on.
                        r = "Error: hallado '@@'.<br>(código ##)"
                    Case E.arg_no_valid
                        r = "Error: el argumento en '@@' no es válido."
                    Case E.trobat_error_punt
                        r = "Hallado error en el punto {0}."
                    Case E.just_x
                        r = "Sólo se admite la variable x' para hallar las raíces."
                    Case E.only_one_equal_sign
                        r = "Error. Sólo se admite un signo igual '='."
                    Case E.real_solutions
                        r = "Soluciones reales:"
                    Case E.root
                        r = "Raíz @@:"
                    Case E.polyold_approximation
                        r = "Aproximación polinómica en el intervalo [{0},{1}]. ({2} puntos)"
                    Case E.decimal_point
                        r = "Use el punto '.' como separador decimal (y no la coma)."
                    Case E.not_defined_function
                        r = "La función no está definida en {0}"
                    Case E.ComplexOld_roots
                        r = "Raíces complejas:"
                    Case E.or_division_by_zero
                        r = " ...o división por cero."
                    Case E.please_separe_by_semicolon
                        r = "Por favor, separe las 'substituciones' por punto y coma (;)."
                    Case E.division_by_zero
                        r = "División por cero."
                    Case E.error_found_in_subsAc, 39
                        r = "Hallado un error en las ctes./definiciones. Por favor, revise."
                    Case E.diferent_arguments
                        r = "Error. Argumentos diferentes."
                    Case E.no_valid
                        r = "No es válido: {0}"
                    Case E.value_out_of_range
                        r = "Valor fuera de rango."
                    Case E.deep_error
                        r = "Error. x (o un número o expresión) deben preceder a '<b>^</b>' y necesita un exponente entero. Ejemplo: (x+1)^2"
                    Case E.polyold_approx
                        r = "Aproximación polinómica en la Calculadora Polinómica."
                    Case E.interval
                        r = "Intervalo [{0},{1}]. ({2} puntos)"
                    Case E.try_another_interval
                        r = "-----<br>(Quizás, pruebe otro intervalo/puntos.)"
                    Case E.polyold_approximationMiniTitle
                        r = "Aproximación."
                    Case E.please_wait
                        r = "Por favor, espere ..."
                    Case E.singular_MatrixOld
                        r = "Matriz singular."
                    Case E.matrixold_square
                        r = "Matriz no cuadrada."
                    Case E.pass_linear
                        r = "Ecuación no lineal."
                    Case E.hex_oct_bin_menu
                        r = "hexadecimal|octal|binario"
                    Case E.missing_parenthesis
                        r = "Faltan paréntesis."
                    Case E.not_comprised
                        r = "No contemplado: {0}"
                    Case E.more
                        r = "Más..."
                    Case E.close
                        r = "Cerrar."
                    Case E.max_N_points
                        r = "Max. {0} puntos."
                    Case E.function_definition
                        r = "Error, número de argumentos diferente."
                    Case Else
                        r = "Error."
                End Select

            ' Italian block, exact code "it". Several of its texts end in a space, including
            ' trobat_error_punt and more. msg keeps that space, and when the suffix is on it is
            ' appended after it, so those results show two spaces before "(Err.#:".
            Case "it"
                Select Case i
                    Case E.p_l
                        r = "Errore. L'approssimazione di funzione potrebbe essere soltanto eseguita con una variabile (la variabile x)."
                    Case E.var_x
                        r = "Un e soltanto una variabile per la grafica."
                    Case E.falta_un_operand
                        r = "Errore: mancando un operando."
                    Case E.falta_p_c
                        r = "Errore. Manca @@ destra parentesi (o parentesi sinistra eccessiva)."
                    Case E.falta_p_o
                        r = "Errore. Manca @@ sinistra parentesi (o parentesi destra eccesiva)."
                    Case E.buscant_error
                        ' This trailing space reaches the caller unchanged. buscant_error never
                        ' gets the suffix, so the result ends in "riesaminare. " with the space as
                        ' its last character.
                        r = "Trovato errore in f(x) o nelle 'sostituzioni'. Per favore, riesaminare. "
                    Case E.trobat_coma_punt_coma
                        r = "Trovato un virgola (,) o punto e virgola (;) in f(x) (soltanto valido per l'interpolazione; vedere le note)."
                    Case E.e_notacio_cientif
                        r = "Errore. Per favore, non usare 'e' come variabile non come 'sostituzioni', vedere le note."
                    Case E.fun_buida
                        r = "Funzione vuota."
                    Case E.no_rels
                        r = "Non potrebbe trovare le radici."
                    Case E.calcular_p
                        r = "Lei potrebbe usare soltanto 'x' come variabile in f(x) per ottenere p(x)."
                    Case E.no_mig_signe
                        r = "Errore. Lei non può collocare '=', '<' nor '>'."
                    Case E.funcio_recursiva
                        r = "Errore. Trovata variabile @@ in chiamata ricorsiva."
                    Case E.falta_operador
                        r = "L'errore: mancando un operatore (+,-,/,*, ecc.)."
                    Case E.falta_operand
                        r = "L'errore: mancando un operando o una divisione per zero."
                    Case E.trobat_error
                        r = "Errore: trovato '@@'.<br>(codice ##)"
                    Case E.arg_no_valid
                        r = "Errore: argomento alla funzione '@@' non è valido."
                    Case E.trobat_error_punt
                        ' Worked example: String.Format(text, 3) on the two-argument result gives
                        ' "Trovato errore al punto 3.  (Err.#:" plus the id and ")", with two
                        ' spaces. The suffix adds its own leading space after the one already
                        ' here.
                        r = "Trovato errore al punto {0}. "
                    Case E.just_x
                        r = "Lei potrebbe usare soltanto 'x' come variabile per ottenere p(x)."
                    Case E.only_one_equal_sign
                        r = "Errore: ammesso soltanto un uguale '='."
                    Case E.real_solutions
                        r = "Soluzioni reali:"
                    Case E.root
                        r = "Radici @@:"
                    Case E.polyold_approximation
                        r = "Approssimazione polinomiale all'intervallo [{0},{1}]. ({2} punti)"
                    Case E.decimal_point
                        r = "Usare un punto '.' comme separatore decimale (invece di punto e virgola)."
                    Case E.not_defined_function
                        r = "La funzione non è definita a {0}"
                    Case E.ComplexOld_roots
                        r = "Radici complesse:"
                    Case E.or_division_by_zero
                        r = " ...o divisione per zero."
                    Case E.please_separe_by_semicolon
                        r = "Separare per favore le 'sostituzioni' per punto e virgola (;)."
                    Case E.division_by_zero
                        r = "Divisione per zero."
                    Case E.error_found_in_subsAc, 39
                        r = "Trovato errore nelle sostituzioni. Per favore, riesaminare."
                    Case E.diferent_arguments
                        r = "Errore. Argomento diverse."
                    Case E.no_valid
                        r = "Non valido: {0}"
                    Case E.value_out_of_range
                        r = "Errore di valore fuori di gamma."
                    Case E.deep_error
                        r = "Errore. x (o un numero, un'espressione) dovere precedere '<b>^</b>' and ha bisogno un esponente di un numero intero. Esempio: (x+1)^2"
                    Case E.polyold_approx
                        r = "Approssimazione polinomiale Calcolatrice polinomiale."
                    Case E.interval
                        r = "Intervallo [{0},{1}]. ({2} punti)"
                    Case E.try_another_interval
                        r = "-----<br>(Forse, tentare altri intervallo/punti.)"
                    Case E.polyold_approximationMiniTitle
                        r = "Approssimazione."
                    Case E.please_wait
                        r = "Attendere, per favore ..."
                    Case E.singular_MatrixOld
                        r = "Matrice singolare."
                    Case E.matrixold_square
                        r = "Matrici non quadrate."
                    Case E.pass_linear
                        r = "Equazione non lineare."
                    Case E.hex_oct_bin_menu
                        r = "esadecimale|ottale|binario"
                    Case E.missing_parenthesis
                        r = "Manca parentesis."
                    Case E.not_comprised
                        r = "Non coperti: {0}"
                    Case E.more
                        ' This label is several words with a trailing space, longer than "More..."
                        ' in English. A control sized to the English label may need more room for
                        ' this one.
                        r = "Per saperne di più ... "
                    Case E.close
                        r = "Chiudere."
                    Case E.max_N_points
                        r = "Max. {0} punti."
                    Case E.function_definition
                        r = "Errore, numero argomento diverse."
                    Case Else
                        r = "Errore."
                End Select

            ' Portuguese block, exact code "pt". Its texts are matched to ids separately from the
            ' Spanish block, even where they read alike, so editing one block does not change the
            ' other.
            Case "pt"
                Select Case i
                    Case E.p_l
                        r = "Erro. A aproximação de função só pode ser executada com uma variável (variável x)."
                    Case E.var_x
                        r = "Um e variável de único para gráficos."
                    Case E.falta_un_operand
                        r = "Erro: perdendo um operand. "
                    Case E.falta_p_c
                        r = "Erro. Falta @@ parêntese direitos (ou parêntese esquerdos excessivos)."
                    Case E.falta_p_o
                        r = "Erro. Falta @@ parêntese esquerdos (ou parêntese direitos excessivos)."
                    Case E.buscant_error
                        r = "Erro achado em f(x) ou nas 'substituições'. Por favor revise."
                    Case E.trobat_coma_punt_coma
                        r = "Achou um de cólon (,) ou de ponto-e-vírgula (;) em f (x) (único válido para interpolation; vê notas)."
                    Case E.e_notacio_cientif
                        ' This is the longest Portuguese text. It holds '^', '=' and a decimal
                        ' value but no braces, so String.Format leaves it unchanged. Unlike in
                        ' deep_error, the '^' here is not wrapped in <b> tags.
                        r = "Erro. Por favor, não usa 'e' como variável nem como constante a substituir (vê as notas).Único uso de 'e' por exemplo como em 3e-5 (=3*10^-5). Para constante neperiana escreva exp(1) (= 2.71828182845905). "
                    Case E.fun_buida
                        r = "Esvazie função."
                    Case E.no_rels
                        r = "Não podia achar as raizes."
                    Case E.calcular_p
                        r = "Você só pode usar 'x' como variável em f(x) obter p(x)"
                    Case E.no_mig_signe
                        r = "Erro. Você não pode colocar '=', '<' nor '>'."
                    Case E.funcio_recursiva
                        r = "Erro. Recursive invocou variável @@."
                    Case E.falta_operador
                        r = "Erro: perdendo um operador (+,-,/,*, etc.). "
                    Case E.falta_operand
                        r = "Erro: perdendo um operand ou divisão por zero."
                    Case E.trobat_error
                        r = "Erro: achou '@@'.<br>(código ##)"
                    Case E.arg_no_valid
                        r = "Erro: argumento em função '@@' não é válido."
                    Case E.trobat_error_punt
                        r = "Erro achado em ponto {0}."
                    Case E.just_x
                        r = "Você só pode usar 'x' como variável obter p(x)"
                    Case E.only_one_equal_sign
                        r = "Erro: só admitiu um sinal de igualdade '='."
                    Case E.real_solutions
                        ' A space follows the colon, so a value appended directly comes after one
                        ' space, as in "Soluções reais: 2". The English form has no such space and
                        ' needs one added.
                        r = "Soluções reais: "
                    Case E.root
                        r = "Raiz @@:"
                    Case E.polyold_approximation
                        r = "Aproximação polinômial em intervalo [{0},{1}]. ({2} pontos)"
                    Case E.decimal_point
                        r = "Use um ponto '.' como separador decimal (em vez de um cólon)."
                    Case E.not_defined_function
                        r = "A função não é definida em {0}"
                    Case E.ComplexOld_roots
                        r = "Raizes ComplexOldas:"
                    Case E.or_division_by_zero
                        r = " ...ou divisão por zero."
                    Case E.please_separe_by_semicolon
                        r = "Por favor, separa as 'substituições' por ponto-e-vírgulas (;)."
                    Case E.division_by_zero
                        r = "A divisão por zero."
                    Case E.error_found_in_subsAc, 39
                        r = "Erro achado nas substituições. Por favor, revise."
                    Case E.diferent_arguments
                        r = "Erro. Argumentos diferentes."
                    Case E.no_valid
                        r = "Não é válido: {0}"
                    Case E.value_out_of_range
                        r = "Fora do alcance estime erro."
                    Case E.deep_error
                        r = "Erro. x (ou um número, ou expressão) devem preced '<b>^</b>' e necessita um exponente de número inteiro. O exemplo: (x+1)^ 2"
                    Case E.polyold_approx
                        r = "Aproximação polinômial em Calculadora Polinomial."
                    Case E.interval
                        r = "Intervalo [{0},{1}]. ({2} pontos)"
                    Case E.try_another_interval
                        r = "-----<br>(Talvez, tente outro intervalo/pontos.)"
                    Case E.polyold_approximationMiniTitle
                        r = "Aproximação."
                    Case E.please_wait
                        r = "Por favor, espere ..."
                    Case E.singular_MatrixOld
                        r = "Matriz singular."
                    Case E.matrixold_square
                        r = "Matriz não quadrada."
                    Case E.pass_linear
                        r = "Equaçao não linha."
                    Case E.hex_oct_bin_menu
                        r = "hexadecimal|octal|binario"
                    Case E.missing_parenthesis
                        r = "Faltan parênteses."
                    Case E.not_comprised
                        r = "Não abrangido: {0}"
                    Case E.more
                        r = "Mais ..."
                    Case E.close
                        r = "Fechar."
                    Case E.max_N_points
                        r = "Max. {0} pontos."
                    Case E.function_definition
                        r = "Erro, número argumentos diferente."
                    Case Else
                        r = "Erro."
                End Select

            ' Dutch block, exact code "nl". Some of its texts end in a space, for example var_x,
            ' please_separe_by_semicolon and missing_parenthesis. msg returns that space as is,
            ' and the suffix, when on, adds a second one.
            Case "nl"
                Select Case i
                    Case E.p_l
                        r = "Fout. Functie-benadering kan enkel uitgevoerd worden op functies met één variabele (variabele x)."
                    Case E.var_x
                        r = "Eén en enkel één variabele voor grafieken. "
                    Case E.falta_un_operand
                        r = "Fout: er ontbreekt een operand."
                    Case E.falta_p_c
                        r = "Fout. Er ontbreken @@ gesloten haakjes (of overbodige open haakjes)."
                    Case E.falta_p_o
                        r = "Fout. Er ontbreken @@ open haakjes (of overbodige gesloten haakjes)."
                    Case E.buscant_error
                        r = "Fout gevonden in f(x) of in de 'substituties'. Kijk a.u.b. na."
                    Case E.trobat_coma_punt_coma
                        r = "Er werd een komma (,) of puntkomma (;) in f(x) gevonden (enkel geldig voor interpolatie; zie opmerkingen)."
                    Case E.e_notacio_cientif
                        r = "Fout. ‘e’ Is niet toegestaan als variabele."
                    Case E.fun_buida
                        r = "Lege functie."
                    Case E.no_rels
                        r = "Kon de wortels niet vinden."
                    Case E.calcular_p
                        r = "U mag enkel 'x' gebruiken als variabele in f(x) teneinde p(x) te bekomen."
                    Case E.no_mig_signe
                        r = "Fout. U mag geen '=', '<' of '>' gebruiken."
                    Case E.funcio_recursiva
                        r = "Fout. Recursief geneste variabele @@."
                    Case E.falta_operador
                        r = "Fout: er ontbreekt een operator (+,-,/,*, etc.)."
                    Case E.falta_operand
                        r = "Fout: er ontbreekt een operand of deling door nul."
                    Case E.trobat_error
                        ' Here the quoted @@ comes before the verb ("'@@' gevonden"). A fill that
                        ' replaces markers by name still works, since it does not depend on where
                        ' a marker sits in the sentence.
                        r = "Fout: '@@' gevonden.<br>(code ##)"
                    Case E.arg_no_valid
                        r = "Fout: argument in '@@' functie is niet geldig."
                    Case E.trobat_error_punt
                        r = "Fout gevonden op het punt {0}."
                    Case E.just_x
                        r = "U mag enkel 'x' gebruiken als variabele teneinde p(x) te bekomen."
                    Case E.only_one_equal_sign
                        r = "Fout: enkel één gelijkheidsteken '=' toegestaan."
                    Case E.real_solutions
                        r = "Reële oplossingen:"
                    Case E.root
                        r = "Wortel @@:"
                    Case E.polyold_approximation
                        r = "PolyOlde benadering op het interval [{0},{1}]. ({2} punten)"
                    Case E.decimal_point
                        r = "Gebruik een punt '.' als decimalen-scheiding (in plaats van een komma)."
                    Case E.not_defined_function
                        r = "De functie is niet gedefinierd op {0}"
                    Case E.ComplexOld_roots
                        r = "ComplexOlde wortels:"
                    Case E.or_division_by_zero
                        r = " ...of deling door nul."
                    Case E.please_separe_by_semicolon
                        r = "Scheidt de 'substituties' a.u.b. door kommapunten. "
                    Case E.division_by_zero
                        r = "Deling door nul."
                    Case E.error_found_in_subsAc, 39
                        r = "Fout gevonden in de substituties. Kijk a.u.b. na."
                    Case E.diferent_arguments
                        r = "Fout. Verschillende argumenten."
                    Case E.no_valid
                        r = "Niet geldig: {0}"
                    Case E.value_out_of_range
                        r = "Waarde buiten bereik."
                    Case E.deep_error
                        r = "Fout. x (of een getal, of een uitdrukking) moet aan '<b>^</b>' voorafgaan en heeft een gehele exponent nodig. Voorbeeld: (x+1)^2"
                    Case E.polyold_approx
                        r = "PolyOlde benadering  in Polynomische rekenmachine"
                    Case E.interval
                        r = "Interval [{0},{1}]. ({2} punten)"
                    Case E.try_another_interval
                        ' A space follows the <br>, as in the English and German texts, so the
                        ' second line starts with a space unless the receiver's rendering
                        ' collapses it.
                        r = "---<br> (Misschien, de poging ander Interval/punten.)"
                    Case E.polyold_approximationMiniTitle
                        r = "PolyOlde benadering."
                    Case E.please_wait
                        r = "Wacht, alstublieft ..."
                    Case E.singular_MatrixOld
                        r = "Singuliere MatrixOld."
                    Case E.matrixold_square
                        r = "MatrixOld nee vierkante."
                    Case E.pass_linear
                        r = "Vergelijking is nee lineaire."
                    Case E.hex_oct_bin_menu
                        r = "hexadecimale|octaal|binair"
                    Case E.missing_parenthesis
                        r = "Ontbreken haakjes "
                    Case E.not_comprised
                        r = "Niet geregeld: {0}"
                    Case E.more
                        r = "Meer ..."
                    Case E.close
                        r = "Sluiten."
                    Case E.max_N_points
                        r = "Max. {0} punten."
                    Case E.function_definition
                        ' Word for word the same as diferent_arguments above. With the suffix off,
                        ' a Dutch user sees identical results for both ids; with it on, only the
                        ' number tells them apart.
                        r = "Fout. Verschillende argumenten."
                    Case Else
                        r = "Fout."
                End Select


            ' German block, exact code "de". Six texts here end in a space: falta_p_o,
            ' real_solutions, root, ComplexOld_roots, or_division_by_zero and
            ' please_separe_by_semicolon. msg returns them unchanged, and the suffix, when on,
            ' adds a second space after them.
            Case "de"
                Select Case i
                    Case E.p_l
                        r = "Fehler. Funktionannäherung kann nur mit einer Variable (veränderlichem x) durchgeführt werden."
                    Case E.var_x
                        r = "Eine und nur eine Variable für Grafik."
                    Case E.falta_un_operand
                        r = "Fehler: ein Operand fehlt."
                    Case E.falta_p_c
                        r = "Fehler. Fehlen @@ rechte Parentheses (oder zu viel linke Parentheses)."
                    Case E.falta_p_o
                        r = "Fehler. Fehlen @@ linke Parentheses (oder zu viel rechte Parentheses). "
                    Case E.buscant_error
                        r = "Fehler in f(x) oder im 'Substitutionen' gefundenen. Bitte überprüfen."
                    Case E.trobat_coma_punt_coma
                        r = "Hat einen Doppelpunkt(,) gefunden oder Strichpunkt(;) in f(x) (nur gültig für Interpolation; sieht Notizen)."
                    Case E.e_notacio_cientif
                        r = "Fehler. Kann 'e' als veränderlich nicht stellen."
                    Case E.fun_buida
                        r = "Entleeren Funktion."
                    Case E.no_rels
                        r = "Könnte die Nullstellen nicht finden."
                    Case E.calcular_p
                        r = "Sie können nur 'x' benutzen als veränderlich in f(x), p(x) zu erhalten."
                    Case E.no_mig_signe
                        r = "Fehler. Sie können '=', '<' noch '>' nicht stellen."
                    Case E.funcio_recursiva
                        r = "Fehler. Rekursiv Schachtelung Variable @@."
                    Case E.falta_operador
                        r = "Fehler: ein Operator fehlt (+,-,/,*, ...)."
                    Case E.falta_operand
                        r = "Fehler: ein Operand fehlt oder Teilung durch null."
                    Case E.trobat_error
                        r = "Fehler: hat gefunden '@@'.<br>(code ##)"
                    Case E.arg_no_valid
                        r = "Fehler: Die Funktion's '@@' Argument ist nicht gültig."
                    Case E.trobat_error_punt
                        r = "Gefundenen Fehler an Punkt {0}."
                    Case E.just_x
                        r = "Sie können nur 'x' benutzen als veränderlich, p(x) zu erhalten."
                    Case E.only_one_equal_sign
                        r = "Fehler: hat nur ein Gleichheitszeichen zugegeben '='."
                    Case E.real_solutions
                        r = "Reellen Lösungen: "
                    Case E.root
                        r = "Nullstelle @@: "
                    Case E.polyold_approximation
                        r = "Polynomische Annäherung an Abstand [{0},{1}]. ({2} deutet)"
                    Case E.decimal_point
                        r = "Benutzen Sie einen Punkt '.' als Dezimalseparator (statt eines Doppelpunkts)."
                    Case E.not_defined_function
                        ' This is the only not_defined_function text whose {0} falls mid-sentence.
                        ' Slots are filled by index, not by position, so String.Format(text, "g")
                        ' gives "Die Funktion g ist nicht definiert." with the same argument as
                        ' every other language.
                        r = "Die Funktion {0} ist nicht definiert."
                    Case E.ComplexOld_roots
                        r = "Komplex Nullstellen: "
                    Case E.or_division_by_zero
                        ' Unlike every other block's or_division_by_zero, this fragment has no
                        ' leading space. Joined directly after falta_un_operand with the suffix
                        ' off, the German forms give "Fehler: ein Operand fehlt....oder Teilung
                        ' durch null. ", with no space between the sentences and one at the end.
                        r = "...oder Teilung durch null. "
                    Case E.please_separe_by_semicolon
                        r = "Bitte trennt den 'Substitutionen' durch Strichpunkte (;). "
                    Case E.division_by_zero
                        r = "Teilung durch null."
                    Case E.error_found_in_subsAc, 39
                        r = "Fehler im 'Substitutionen' gefundenen.  Bitte überprüfen."
                    Case E.diferent_arguments
                        r = "Fehler. Verschiedene Argumente."
                    Case E.no_valid
                        r = "Nicht valid: {0}"
                    Case E.value_out_of_range
                        r = "Aus Bereichwertfehler."
                    Case E.deep_error
                        r = "Fehler. x (oder eine Zahl, oder ein Ausdruck) muss '<b>^</b>' vorangehen und braucht einen ganzzahligen Exponenten. Beispiel: (x+1)^2"
                    Case E.polyold_approx
                        r = "Polynomische Annäherung im Polynomischer Taschenrechner"
                    Case E.interval
                        r = "Abstand [{0},{1}]. ({2} deutet)"
                    Case E.try_another_interval
                        r = "---<br> (Vielleicht, versuch ander Abstand/deutet.)"
                    Case E.polyold_approximationMiniTitle
                        ' This is the only polyold_approximationMiniTitle text without a final
                        ' period, and it is returned as written.
                        r = "Annäherung"
                    Case E.please_wait
                        r = "Warten Sie, bitte ..."
                    Case E.singular_MatrixOld
                        r = "Singuläre Matrizen."
                    Case E.matrixold_square
                        r = "Matrizen ist nicht quadratishen."
                    Case E.pass_linear
                        r = "Gleichung ist nicht lineare."
                    Case E.hex_oct_bin_menu
                        r = "hexadezimal|oktal|binär"
                    Case E.missing_parenthesis
                        r = "Fehlen Parentheses"
                    Case E.not_comprised
                        r = "Nicht unter: {0}"
                    Case E.more
                        r = "Mehr ..."
                    Case E.close
                        r = "Schließen."
                    Case E.max_N_points
                        r = "Max. {0} Punkt."
                    Case E.function_definition
                        r = "Fehler. Verschiedene Argumente."
                    Case Else
                        r = "Fehler."
                End Select
            ' English serves every unmatched code and window 0. It is also the only block that has
            ' a Case for every id used in the blocks above. When adding an id, add it here first
            ' and then to each language. Any block without its own Case returns only its generic
            ' word plus the number.
            Case Else
                ' English texts, which serve as the reference for the markers each id carries. @@
                ' appears in falta_p_c, falta_p_o, funcio_recursiva, arg_no_valid and root, and
                ' trobat_error has both @@ and ##. polyold_approximation and interval take {0} to
                ' {2}; trobat_error_punt, not_defined_function, no_valid, not_comprised and
                ' max_N_points take {0}. Every block above keeps the same markers and slots for
                ' these ids, so a caller's fill step works whatever the language.
                Select Case i
                    Case E.p_l
                        r = "Error. Function approximation only may be performed with one variable (variable x)."
                    Case E.var_x
                        r = "One and only one variable for graphics."
                    Case E.falta_un_operand
                        r = "Error: missing an operand."
                    Case E.falta_p_c
                        r = "Error. Missing @@ a closing parenthesis (or excessive opening parentheses)."
                    Case E.falta_p_o
                        r = "Error. Missing @@ an opening parenthesis (or excessive closing parentheses)."
                    Case E.buscant_error
                        r = "Found error in f(x) or in the 'constants/defs.'. Please review."
                    Case E.trobat_coma_punt_coma
                        r = "Found a colon (:) or semicolon (;) in f(x) (only valids for interpolation; see notes)."
                    Case E.e_notacio_cientif
                        ' '(=3*10^-5)' and '(= 2.71828182845905)' are plain text, and with no
                        ' braces String.Format changes nothing. This is one of the two long
                        ' e_notacio_cientif texts; the Portuguese one follows the same layout.
                        r = "Error. Please, don't use 'e' as variable nor as constant to substitute (see the notes).Only use 'e' for example as in 3e-5 (=3*10^-5). For neperian constant write exp(1) (= 2.71828182845905)."
                    Case E.fun_buida
                        r = "Empty function."
                    Case E.no_rels
                        r = "Couldn't find the roots."
                    Case E.calcular_p
                        r = "You may only use 'x' as variable in f(x) to obtain p(x)"
                    Case E.no_mig_signe
                        r = "Error. You can't place '=', '<' nor '>'."
                    Case E.funcio_recursiva
                        r = "Error. Recursive nested variable @@."
                    Case E.falta_operador
                        r = "Error: missing an operator (+,-,/,*, etc.)."
                    Case E.falta_operand
                        r = "Error: missing an operand or division by zero."
                    Case E.trobat_error
                        r = "Error: found '@@'.<br>(code ##)"
                    Case E.arg_no_valid
                        r = "Error: argument in function '@@' isn't valid."
                    Case E.trobat_error_punt
                        r = "Found error at point {0}."
                    Case E.just_x
                        r = "You may only use 'x' as variable to obtain p(x)"
                    Case E.only_one_equal_sign
                        r = "Error: only admitted one equal sign '='."
                    Case E.real_solutions
                        r = "Real solutions:"
                    Case E.root
                        r = "Root @@:"
                    Case E.polyold_approximation
                        r = "PolyOld approximation at interval [{0},{1}]. ({2} points)"
                    Case E.decimal_point
                        r = "Use a point '.' as decimal separator (instead of a colon ',')."
                    Case E.not_defined_function
                        r = "The function isn't defined at {0}"
                    Case E.ComplexOld_roots
                        r = "ComplexOld roots:"
                    Case E.or_division_by_zero
                        r = " ...or division by zero."
                    Case E.please_separe_by_semicolon
                        r = "Please, separate the 'constants/func. definitions' by semicolons (;)."
                    Case E.division_by_zero
                        r = "Division by zero."
                    Case E.error_found_in_subsAc, 39
                        r = "Found an error in the constants/func. definitions box. Please, review."
                    Case E.diferent_arguments
                        r = "Error. Different arguments."
                    Case E.no_valid
                        r = "Not valid: {0}"
                    Case E.value_out_of_range
                        r = "Out of range value error."
                    Case E.deep_error
                        r = "Error. x (or a number, or expression) must preced '<b>^</b>' and needs an integer exponent. Example: (x+1)^2"
                    Case E.polyold_approx
                        r = "PolyOld approximation in PolyOld Calculator."
                    Case E.interval
                        r = "Interval [{0},{1}]. ({2} points)"
                    Case E.try_another_interval
                        r = "---<br> (Perhaps, try another interval/points.)"
                    Case E.polyold_approximationMiniTitle
                        r = "PolyOld approximation."
                    Case E.please_wait
                        r = "Please, wait ..."
                    Case E.singular_MatrixOld
                        r = "Singular MatrixOld."
                    Case E.matrixold_square
                        r = "MatrixOld isn't square."
                    Case E.pass_linear
                        r = "Equation isn't linear."
                    Case E.hex_oct_bin_menu
                        r = "hexadecimal|octal|binary"
                    Case E.missing_parenthesis
                        r = "Missing a parenthesis"
                    Case E.not_comprised
                        r = "Not implemented: {0}"
                    Case E.more
                        r = "More..."
                    Case E.close
                        ' Here close has no final period, while every other block's close text
                        ' ends in one. When the suffix is on, it follows directly after the word:
                        ' "Close (Err.#:" plus the id and ")".
                        r = "Close"
                    Case E.max_N_points
                        r = "Max. {0} points."
                    Case E.function_definition
                        ' This is the longest function_definition text: it names the function
                        ' definition outright, while the Dutch and German blocks reuse their
                        ' diferent_arguments wording.
                        r = "Error, the number of arguments does not match the function definition."
                    Case Else
                        ' Window 0 also ends up here for any id without a Case. Worked example:
                        ' msg(0, 999), if 999 matches no Case, gives "Error. (Err.#:999)", and
                        ' msg(0, 999, False) gives "Error.".
                        r = "Error."
                End Select
        End Select
        ' The suffix is added after the text is chosen, so it appears in every language and also
        ' after the generic word from a Case Else. Through the two-argument overload it is always
        ' added, except for buscant_error. Worked example: with i = 39 and an English window, the
        ' result is "Found an error in the constants/func. definitions box. Please, review.
        ' (Err.#:39)". The suffix holds no braces, so a later String.Format over the whole result
        ' still sees only the text's own {n} slots. Labels such as close, more, please_wait or
        ' hex_oct_bin_menu get the suffix too unless False is passed. On the menu text it lands
        ' after the last '|' item and becomes part of that label.
        If dspNumError AndAlso (i <> E.buscant_error) Then r &= " (Err.#:" & i.ToString & ")"
        ' r is returned directly. .NET strings are immutable, so a caller that applies Replace for
        ' @@ or ##, or String.Format for {n}, builds a new string, and the texts above stay the
        ' same for the next call.
        Return r
    End Function
End Class
End Namespace
