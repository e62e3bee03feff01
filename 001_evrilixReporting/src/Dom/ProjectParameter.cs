using System;
using System.ComponentModel;
using System.Diagnostics;

namespace evrilix.Reporting.Dom
{
    /// <summary>
    /// Object for project parameters within project structure.
    /// </summary>
    [DebuggerDisplay("{Name}({ParameterType}) -> {Contents}")]
    public class ProjectParameter : DomItem
    {
        private CollectionProjectParameters _projectParameters;

        internal ProjectParameter(CollectionProjectParameters projectParameterCollection, DomItem item, string parameterName) : base(item)
        {
            this.InternalObjectType = parameterName; _projectParameters = projectParameterCollection;
        }

		protected void Initialize(CollectionProjectParameters projectParameterCollection, string parameterName)
		{

			DomItem handleItem = projectParameterCollection.NewItem(0, parameterName);

			domHandle = handleItem.Handle;

			SetParentComponent(handleItem.Parent);

            projectParameterCollection.Insert(0, this);

            this.InternalObjectType = parameterName; _projectParameters = projectParameterCollection;
		}

		/// <summary>
		/// Creates a new parameter and adds it to the collection.
		/// </summary>
		/// <param name="projectParameterCollection">Collection of project parameters.</param>
		/// <param name="parameterName">Name of the project parameter.</param>
		public ProjectParameter(CollectionProjectParameters projectParameterCollection, string parameterName) : base(projectParameterCollection.DomItem, IntPtr.Zero)
		{
			Initialize(projectParameterCollection, parameterName);
		}

        /// <summary>
        /// This constructor is internally used to create a new project parameter that can be created by cast.
        /// </summary>
        internal ProjectParameter()
		{
        }

		/// <summary>
		/// Gets the name of the project parameter.
		/// </summary>
		/// <value>
		/// Name of the project parameter.
		/// </value>
		public string Name
        {
            get
            {
                return InternalObjectType;
            }
		}


		/// <summary>
		/// Gets or sets the parameter type. This defines how the parameter behaves.
		/// </summary>
		/// <value>
		/// Parameter type.
		/// </value>
		public LlProjectParameterFlag ParameterType
        {
            get
            {
                      return (LlProjectParameterFlag)Enum.Parse(typeof(LlProjectParameterFlag), String.Format("{0}",int.Parse(GetProperty("ParameterType"))));
            }
            set
            {
                int intValue = (int)value;
                SetProperty("ParameterType", String.Format("{0}",intValue));
            }
        }
        

        /// <summary>
        /// Gets or sets the contents of the project parameter.
        /// </summary>
        /// <value>
        /// Contents of the project parameter.
        /// </value>
        public string Contents
        {
            get
            {
                try
                {
					return GetProperty("Contents");
				}
				catch (LL_UnknownProperty_Exception) // not all parameters have a contents, so not existing "Contents" property is valid!
				{
					return string.Empty;
				}
            }
			set
			{
				try
				{
					SetProperty("Contents", value);
				}
				catch (LL_UnknownProperty_Exception) // not all parameters have a contents, so not existing "Contents" property is valid!
				{
				}
			}
        }


		/// <summary>
		/// Gets the localized name of the project parameter.
		/// </summary>
		/// <value>
		/// Localized name of the project parameter.
		/// </value>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string LocalizedName
		{
			get 
			{                
				if (IsGhostMode) return GetProperty("Name");
				else return _projectParameters.DomItem.GetPropertyNameLocalized(GetProperty("Name"));
			}
		}

		/// <summary>
		/// Indicates, whether the parameter is visible in the main application UI.
		/// </summary>
		/// <value>
		/// <c>true</c> if the parameter is visible in the main application UI; otherwise, <c>false</c>.
		/// </value>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool IsVisible
		{
			get
			{
				return GetProperty("IsVisible") == "True";
			}
        }
    }

}
