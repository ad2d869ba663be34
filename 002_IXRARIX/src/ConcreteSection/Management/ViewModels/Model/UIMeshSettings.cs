using System.ComponentModel;
using System.Windows;
using IXRARIX.ConcreteSection.Data.Structure;
using IXRARIX.Data;

namespace IXRARIX.ConcreteSection.Management.ViewModels.Model
{
    /// <summary>
    /// View model for mesh settings. It holds the source settings and a separate template slot that
    /// callers set.
    /// </summary>
    public class UIMeshSettings : UIObject
    {
        private MeshSettings mOriginal;
        private MeshSettings mTemplate;

        /// <summary>
        /// Constructor for this view model element. The output section is initialized from the input section which is not altered.
        /// </summary>
        /// <param name="orig">The mesh settings to wrap.</param>
        public UIMeshSettings( MeshSettings orig )
        {
            mOriginal = orig;
            // The template starts null and stays null until a caller assigns it through Template.
            mTemplate = null;
        }
        
        [ Category( "Analysis Info." ), Description( "The concrete material for the entire model. It can be modified in the Project Settings." ), DisplayName( "Material" ) ]
        public string MeshMaterial
        {
            get
            {
                // Read live from the project model, not from the wrapped settings, so it always
                // shows the current concrete.
                return CS.Controller.Project.Model.Concrete.ShortName;
            }
        }

        [ Browsable( false ) ]
        public MeshSettings Template
        {
            get
            {
                return mTemplate;
            }
            set
            {
                mTemplate = value;
            }
        }
        
        /// <summary>
        /// Replaces the wrapped settings only; the template is left as it is.
        /// </summary>
        public void Update( MeshSettings mesh )
        {
            mOriginal = mesh;
        }
        
    }
}
