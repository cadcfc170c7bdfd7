namespace Bentley.RalmeNo.GeometryModel.MX
    {
    using System.Linq;
    using Bentley.RalmeNo.Model;

    /// <summary>
    /// Rule for establishing dependencies from an master string component to its MXString.
    /// </summary>
    /// <summary xml:lang="cs">
    /// Pravidlo vytvářející závislosti z prvku hlavního řetězce na MXString.
    /// </summary>
    /// <summary xml:lang="de">
    /// Regel zur Schaffung von Abhängigkeiten von Elementen der Hauptzeichenfolge zu MXString.
    /// </summary>
    /// <summary xml:lang="es">
    /// Norma para la creación de dependencias para los elementos de cadena de Master MXString.
    /// </summary>
    /// <summary xml:lang="fr">
    /// Règle pour la création de dépendances de composants de chaîne de caractères principale à MXString.
    /// </summary>
    /// <summary xml:lang="hu">
    /// Szabályozza a függőségek kialakítását a Master string alkotóelemtől az MXString-ig.
    /// </summary>
    /// <summary xml:lang="it">
    /// Regole per la creazione di dipendenze dai componenti string master string a MXString.
    /// </summary>
    /// <summary xml:lang="pl">
    /// Reguła tworzenia zależności od komponentów ciągu głównego do ciągu MXString.
    /// </summary>
    /// <summary xml:lang="pt">
    /// Regra para a criação de dependências de componentes de string mestre para MXString.
    /// </summary>
    /// <summary xml:lang="ro">
    /// Regula pentru crearea dependențelor de componentele șirului xString principal.
    /// </summary>
    /// <summary xml:lang="ru">
    /// Правило для создания зависимостей от компонентов основных строк к MXString.
    /// </summary>
    /// <summary xml:lang="sv">
    /// Regel för att skapa beroenden av mastersträngkomponenten till MXString.
    /// </summary>
    /// <summary xml:lang="tr">
    /// Ana Dize bileşenlerinden MXString'ye bağımlılıkların oluşturulması için Kural.
    /// </summary>
    public class MasterStringAssociatorRule : RuleAssociatorBase
        {
        /// <summary>
        /// Don't allow external construction.
        /// </summary>
        protected MasterStringAssociatorRule ()
            {
            }


        /// <summary>
        /// Only code in this assembly can get a rule with no entities attached. The parameterless
        /// constructor is protected, so other code must either derive from this class or use the
        /// two-entity constructor.
        /// </summary>
        internal static MasterStringAssociatorRule Create ()
            {
            // The rule comes back with no MXString or master entity set. The caller must attach
            // both before the rule can record that the MXString depends on its master string.
            return new MasterStringAssociatorRule ();
            }


        /// <summary>
        /// Construct a MasterStringAssociatorRule.
        /// </summary>
        /// <param name="mxstringEntity"></param>
        /// <param name="masterStringEntity"></param>
        public MasterStringAssociatorRule (LinearEntity2d mxstringEntity, LinearEntity2d masterStringEntity)
            : base (mxstringEntity, masterStringEntity)
            {
            }
        }
    }
