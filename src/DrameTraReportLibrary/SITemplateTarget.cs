using System.Runtime.Serialization;

namespace DrameTra.ReportLibrary
{
    /// <summary>
    /// This is the target template description
    /// </summary>
    [DataContract]
    public class SITemplateTarget : SITemplate, ISITemplateTarget
    {
        /// <summary>
        /// Optional uit to store target specific connection name. Mainly used for deployment to store report manager.
        /// </summary>
        /// <value> Any string value.</value> 
        [DataMember]
        public string ConnectionName { get; set; }

        /// <summary>
        /// Optional uit to store target specific folder name. Mainly used for deployment to store report manager.
        /// </summary>
        /// <value> Any string value.</value> 
        [DataMember]        
        public string FolderName { get; set; }


        /// <summary>
        /// Template Pack name
        /// </summary>
        /// !<value> A template pakc name.</value>
        [DataMember]    
        public string TemplatePackName { get; set; }

        /// <summary>
        /// Template Pack description
        /// </summary>
        /// !<value> A description for template pakc name.</value>
        [DataMember]    
        public string TemplatePackDescription { get; set; }

        /// <summary>
        /// Template push directive id
        /// </summary>
        /// !<value> The id of the template push directive.</value>
        [DataMember]
        public int TemplatePushDirectiveId { get; set; }
    }

    /// <summary>
    /// Carries one row of RetrieveProductTemplatePacks; ProdcutName is filled empty by that query,
    /// and the misspelled member names are part of the data contract.
    /// </summary>
    [DataContract]
    public class SIProductTemplatePack : ISIProductTemplatePack
    {

        /// <summary>
        /// Product Id
        /// </summary>
        /// !<value> A Product Id.</value>
        [DataMember]
        public int ProdcutId { get; set; }

        /// <summary>
        /// Product Name
        /// </summary>
        /// !<value> A Product Name.</value>
        [DataMember]
        public string ProdcutName { get; set; }
        

        /// <summary>
        /// Template Pack name
        /// </summary>
        /// !<value> A template pakc name.</value>
        [DataMember]    
        public string TemplatePackName { get; set; }

        /// <summary>
        /// Template Pack description
        /// </summary>
        /// !<value> A description for template pakc name.</value>
        [DataMember]    
        public string TemplatePackDescription { get; set; }
    }
}
