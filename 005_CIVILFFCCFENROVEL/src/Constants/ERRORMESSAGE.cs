/*
 * Spanish messages shown to the user, grouped like the RESULT codes: alignment (layout) messages,
 * profile messages, and unknown entity or error.
 */
namespace CIVIL_FFCC_FENROVEL.Constants
{
    public static class ERRORMESSAGE
    {
        // LAYOUT IDS
        public static readonly string ALIGNMENT_ERROR_GENERIC = "Hay un error (no indetificado) en el eje";
        public static readonly string MSG_ALIGN_NULL = "Se ha seleccionado una entidad nula.";
        public static readonly string MSG_NO_RAIL = "El eje no es de tipo ferroviario.";
        public static readonly string MSG_NO_CANT = "El eje no tiene definido los peraltes";

        // PROFILE IDS
        public static readonly string PROFILE_ERROR_GENERIC = "Hay un error (no indetificado) en el perfil longitudinal.";
        /// <summary>
        /// Covers both cases in which SelectProfile.GetId returns ObjectId.Null: the alignment has
        /// no profiles, or no profile was chosen.
        /// </summary>
        public static readonly string MSG_PROFILE_NULL = "Se ha seleccionado una entidad nula. O bien no hay perfiles longitudinales definidos en la alineación o bien, no se ha seleccionado ningún perfil.";


        public static readonly string MSG_UNKOWN_ENTITY = "Alineación desconocida";

        /// <summary>
        /// Has no matching RESULT member.
        /// </summary>
        public static readonly string MSG_UNKOWN_ERROR = "Error desconocido";
    
    }
}
