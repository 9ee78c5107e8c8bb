Namespace WinDipoles
''' <summary>
''' Message ids for messages.msg, numbered from 0 in the order messages lists them; callers pass
''' the numbers as literals (2 = falta_un_operand, 28 = division_by_zero).
''' </summary>
Public Enum E
    p_l
    var_x
    falta_un_operand
    falta_p_c
    falta_p_o
    buscant_error
    trobat_coma_punt_coma
    e_notacio_cientif
    fun_buida
    no_rels
    calcular_p
    no_mig_signe
    funcio_recursiva
    falta_operador
    falta_operand
    trobat_error
    arg_no_valid
    trobat_error_punt
    just_x
    only_one_equal_sign
    real_solutions
    root
    polyold_approximation
    decimal_point
    not_defined_function
    ComplexOld_roots
    or_division_by_zero
    please_separe_by_semicolon
    division_by_zero
    error_found_in_subsAc
    diferent_arguments
    no_valid
    value_out_of_range
    deep_error
    polyold_approx
    interval
    try_another_interval
    polyold_approximationMiniTitle
    please_wait
    singular_MatrixOld
    matrixold_square
    pass_linear
    hex_oct_bin_menu
    missing_parenthesis
    not_comprised
    more
    close
    max_N_points
    function_definition
End Enum
End Namespace
