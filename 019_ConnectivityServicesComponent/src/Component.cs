/*
 * Wraps the component service's proxy records (Comp, CompInst, CompBOM, PropDef, PropInst,
 * SrchCond) in objects whose properties read and mostly write the wrapped record directly.
 * Wrappers are built through ServerState, which carries one record kind, and through the IFactory
 * interfaces. Each static Create method takes its factory from the Components object, so a Factory
 * subclass passed to Service decides which concrete types come back. Clone runs that same path
 * again on the current record. Component also keeps children, component definitions and a usage
 * count on the wrapper itself, outside its record.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using Connectivity.Services.Component.Server;

using ComponentServiceProxy = Connectivity.Proxies.Component.ComponentServiceProxy;
using Utils = Connectivity.Proxies.Utils;

namespace Connectivity.Services.Component
{
   /// <summary>
   /// Each constructor sets one of the three fields and leaves the other two at their defaults.
   /// Each wrapper constructor reads only the field of its own kind, so the ServerState must be
   /// built from the matching record.
   /// </summary>
   public sealed class ServerState
   {
      internal ComponentServiceProxy.Comp           Component;
      internal ComponentServiceProxy.CompInst       ComponentInstance;
      internal ComponentServiceProxy.CompBOM        ComponentBOM;

      internal ServerState(ComponentServiceProxy.Comp    component)          { Component = component; }
      internal ServerState(ComponentServiceProxy.CompInst   componentInstance){ ComponentInstance = componentInstance; }
      internal ServerState(ComponentServiceProxy.CompBOM componentBOM)    { ComponentBOM = componentBOM; }	 
   };

   public class Component
   {
      /// <summary>
      /// Called by Component.Create with a ServerState built from a Comp record and the owning
      /// service; Factory returns a plain Component.
      /// </summary>
      public   interface IFactory
      {
         Component Create(ServerState serverState, Components componentService );
      };// Component.IFactory

      public class Property
      {
          public class Item
         {
            internal Item(ComponentServiceProxy.PropInst state) { m_serverState = state;}
            /// <summary>
            /// Builds a new PropInst with no value for the given component; the id argument becomes
            /// PropDefId, and ValTyp comes from the definition's DataType, or null when no
            /// definition is passed.
            /// </summary>
            public   Item(Component component, long id, Component.Property.Definition propDef)
            {
               m_serverState = new Connectivity.Proxies.Component.ComponentServiceProxy.PropInst();
               m_serverState.EntityId = component.Id;
               m_serverState.PropDefId = id;
               m_serverState.Val = null;				
               m_serverState.ValTyp = (propDef == null ? null : propDef.DataType);
            }

            public      long                                          ComponentId            { get { return m_serverState.EntityId;			} }
            public      long                                          PropertyDefinitionId    { get { return m_serverState.PropDefId;			} }
            public      object                                        Value                   { get { return m_serverState.Val;				} }
            public      string                                        ValueType               { get { return m_serverState.ValTyp;				} }

            private ComponentServiceProxy.PropInst m_serverState;
         };// Component.Property.Item class

         public class Definition
         {

            /// <summary>
            /// Void is an alias of Voided, both 0, so only InUse maps to an active record.
            /// </summary>
            public   enum              StateEnum                                   { Voided = 0, InUse = 1, Void = Voided };
			public      ComponentServiceProxy.PropDef ServerState{ get { return m_serverState;          } }

            internal Definition(ComponentServiceProxy.PropDef state)
            {
               m_serverState = state;
               // Captured once here so OriginalDisplayName still reports the server's name after
               // the DisplayName setter changes the record.
               m_originalDisplayName = m_serverState.DispName;
            }
            
            /// <summary>
            /// Builds a definition locally with empty PropId and SetId, so Key and the hash depend
            /// only on DataType and Id respectively; m_originalDisplayName keeps its string.Empty
            /// initialiser on this path.
            /// </summary>
            internal Definition(long id, string displayName, string columnName, 
                                string dataType, int dataLength, StateEnum state, 
                                object defaultValue)
            {
               m_serverState = new ComponentServiceProxy.PropDef();

               m_serverState.Id = id;
               m_serverState.PropId = string.Empty;
               m_serverState.SetId = string.Empty;
               m_serverState.DispName = displayName;
               m_serverState.SysName = columnName;
               m_serverState.Typ = dataType;
               m_serverState.IsAct = (state == StateEnum.InUse);
               m_serverState.DfltVal = defaultValue;
            }

			  public      string                                         ColumnName              { get{ return m_serverState.SysName;			} }
			  public      string                                         DataType                { get{ return m_serverState.Typ;				} }

			 public      string                                         DisplayName             { get{ return m_serverState.DispName;			} 
																								set{ m_serverState.DispName = value;		} }
         		 public      long                                          Id                      { get{ return m_serverState.Id;				} }
			  public      string                                         PropertyIdentifier      { get{ return m_serverState.PropId;			} }
			  public      string                                         PropertySetId           { get{ return m_serverState.SetId;				} }
			   public      object                                        DefaultValue            { get{ return m_serverState.DfltVal;			} }
			  /// <summary>
			  /// The getter reads IsAct false as Voided. The setter stores true only for InUse, so
			  /// assigning Voided or Void clears IsAct.
			  /// </summary>
			  public      StateEnum                                     State                   { get{ return (m_serverState.IsAct==false ? StateEnum.Voided : StateEnum.InUse);	} 
																								set{ m_serverState.IsAct = StateEnum.InUse == value;			} }
			  public      long                                          UsageCount              { get{ return m_serverState.UsageCount;		} }
			  /// <summary>
			  /// True only for negative Ids: -3 gives true, while 0 and 12 give false.
			  /// </summary>
			  public      bool                                          IsDefaultProperty       { get{ return m_serverState.Id < 0;			} }
         public      string                                        OriginalDisplayName     { get{ return m_originalDisplayName;			} }
			  public      object[]                                      ValueList               { get{ return m_serverState.ValArray;			} 
																								set{ m_serverState.ValArray = value;		} }

            /// <summary>
            /// Equality is decided only by comparing GetHashCode results, so DisplayName, DataType
            /// and the value list play no part.
            /// </summary>
            public override bool Equals(object obj)
            {
               if ( (obj == null) || (obj.GetType() != this.GetType()) )
                  return false;
               return (obj.GetHashCode() == this.GetHashCode());
            }

            public override int GetHashCode()
            {
               // Example: SetId "S", PropId "P" and Id 12 give "S:P:12". SetId must be non-null,
               // or SetId.ToString() throws NullReferenceException.
               string  hashBase   = m_serverState.SetId.ToString() + ":" + m_serverState.PropId + ":" + m_serverState.Id;
               return  hashBase.GetHashCode();
            }			

            public      string                                        Key                     
            { 
               get
               {
                  // Example: PropId "P", SetId "S" and DataType "String" give
                  // "Component!P!S!String". Unlike the hash, this key uses DataType and ignores
                  // Id.
                  return "Component!" + this.PropertyIdentifier + "!" + PropertySetId + "!" + DataType;
               }
            }

            private string                                        m_originalDisplayName = string.Empty;			

            private ComponentServiceProxy.PropDef m_serverState;         
         };// Component.Property.Definition class
      }// Component.Property class

      /// <summary>
      /// Starts from a fresh SrchCond. Every property reads or writes one field of it, and
      /// ServerState hands that same record to internal callers.
      /// </summary>
      public  class SearchCondition
      {
         public  SearchCondition()
         {
            m_serverState = new Connectivity.Proxies.Component.ComponentServiceProxy.SrchCond();
         }

		  internal    ComponentServiceProxy.SrchCond ServerState{ get { return m_serverState; } }

         public		long		                                    PropertyDefinitionID       { get{ return m_serverState.PropDefId;	}	
																						            set{ m_serverState.PropDefId = value;	} }
	      public		string	                                    PropertyID                 { get{ return m_serverState.PropId;		}	
																						            set{ m_serverState.PropId = value;		} }
		   public		string	                                    PropertySetID              { get{ return m_serverState.PropSetId;	}	
																						            set{ m_serverState.PropSetId = value;	} }
		   public		long		                                    SearchOperator             { get{ return m_serverState.SrchOper;	}	
																						            set{ m_serverState.SrchOper = value;	} }
		   public		string	                                    SearchText                 { get{ return m_serverState.SrchTxt;		}	
																						            set{ m_serverState.SrchTxt = value;		} }
		   public		string	                                    ValueType                  { get{ return m_serverState.ValTyp;		}	
																						            set{ m_serverState.ValTyp = value;		} }
		   
         /// <summary>
         /// All and Content are aliases with the values 1 and 2, so they compare equal to
         /// AllProperties and AllPropertiesAndContent.
         /// </summary>
         public      enum                                         PropertySearchType         
         { 
            SingleProperty = 0, 
            AllProperties = 1, 
            AllPropertiesAndContent = 2,
            All = AllProperties,
            Content = AllPropertiesAndContent
         };
			  /// <summary>
			  /// Both directions map the two listed proxy values by name. Any other value,
			  /// including an out-of-range cast, reads back or is stored as SingleProperty.
			  /// </summary>
			  public		PropertySearchType                           PropSearchType
         { 
            get
            { 
               switch(m_serverState.PropTyp)
               {
               case ComponentServiceProxy.PropertySearchType.AllProperties : return PropertySearchType.AllProperties;
               case ComponentServiceProxy.PropertySearchType.AllPropertiesAndContent : return PropertySearchType.AllPropertiesAndContent;
               }
               return PropertySearchType.SingleProperty;	
            }
            set
            { 
               switch(value)
               {
               case PropertySearchType.AllProperties : m_serverState.PropTyp = ComponentServiceProxy.PropertySearchType.AllProperties; break;
               case PropertySearchType.AllPropertiesAndContent : m_serverState.PropTyp = ComponentServiceProxy.PropertySearchType.AllPropertiesAndContent; break;
               default : m_serverState.PropTyp = ComponentServiceProxy.PropertySearchType.SingleProperty; break;
               }
            }
         }

         private ComponentServiceProxy.SrchCond m_serverState;
      };// Component.SearchCondition

      /// <summary>
      /// Type casts numerically to and from ComponentTyp, so these numbers must line up with the
      /// proxy's values. No range check is made, so an unlisted proxy value comes back as an
      /// unnamed ComponentType.
      /// </summary>
      public enum ComponentType
      {
                   Unknown         = 0,
                   Part            = 1,
                   Assembly        = 2,
                   Virtual         = 3,
                   Standard        = 4,
                   StandardRef     = 5,
                   Substitute      = 6,
                   Reference       = 7,
                   ContentCenter   = 8,
                   OccurrenceComponent = 9,
                   ComponentDefinition = 10
      };

      public long            Id              { get { return m_serverState.Id;		} }
      public long            FileVersionId   { get { return m_serverState.FileId;	} }	  
      public string          Name            { get { return m_serverState.Name;	} }
      public string          UID             { get { return m_serverState.UID;	} }

      public  ComponentType    Type            
      { 
         get { return (ComponentType)m_serverState.Typ;	} 
         set { m_serverState.Typ = (ComponentServiceProxy.ComponentTyp)value;	} 
      }

      public string          UnitOfMeasure   { get { return m_serverState.BaseUofM;	} }
      public string          BOMStructure    { get { return m_serverState.BOMStruct;	} }

      /// <summary>
      /// The dictionary is keyed by Component, whose Equals and GetHashCode use only Id, so child
      /// membership is by Id and the bool values are never read.
      /// </summary>
      public       void      ClearChildren()   
      { 
         m_childComps.Clear();
      }

      /// <summary>
      /// A second wrapper with an Id already present is ignored and the first one stays. A null
      /// child throws ArgumentNullException from the dictionary.
      /// </summary>
      public       void      AddChild( Component childComp )
      {
         if( !m_childComps.ContainsKey( childComp ) )
            m_childComps.Add( childComp, true );
      }

      public       bool      HasChild( Component childComp )
      {
         return m_childComps.ContainsKey( childComp );
      }

      public       int       NumChildren    { get { return m_childComps.Count;  } }	
      /// <summary>
      /// Enumerates the dictionary's keys in its own order; nothing here sorts them.
      /// </summary>
      public       IEnumerable Children     { get { return m_childComps.Keys;  } }

      public       void      ClearComponentDefinitions() 
      { 
         m_componentDefinitions.Clear();
      }

      /// <summary>
      /// SortedList matches keys with ComponentDefintionComparer, so a definition whose Id is
      /// already present adds no second entry. Only the keys matter; the stored value is always
      /// null.
      /// </summary>
      public       void      AddComponentDefinition( Component compDef )
      {
         m_componentDefinitions[ compDef ] = null;
      }

      public       IEnumerable    ComponentDefinitions  { get { return m_componentDefinitions.Keys;    } }		
      public       int            NumComponentDefinitions  { get { return m_componentDefinitions.Count;   } }
      /// <summary>
      /// Kept only on this wrapper and never written to m_serverState. Clone produces a wrapper
      /// whose usage count is back at 0 and whose children and definitions are empty.
      /// </summary>
      public       double         UsageCount         
      { 
         get 
         { 
            return m_usageCount; 
         } 
         set 
         { 
            m_usageCount = value;
         } 
      }

      /// <summary>
      /// Sorts by descending Id. For Ids 5 and 9, Compare(5, 9) returns 4, so 9 comes before 5.
      /// Non-Component or null arguments compare as equal. An Id difference outside the int range
      /// makes Convert.ToInt32 throw OverflowException.
      /// </summary>
      private class ComponentDefintionComparer : IComparer
      {
         public int Compare( object x, object y )
         {            
            Component comp1 = x as Component;
            Component comp2 = y as Component;

            if( comp1 == null  || comp2 == null ) 
               return 0;
            return Convert.ToInt32( comp2.Id - comp1.Id );
         }
      }

      /// <summary>
      /// Reads only serverState.Component, so a ServerState built from a CompInst or CompBOM leaves
      /// this wrapper without a Comp record.
      /// </summary>
      protected internal Component(ServerState serverState, Components componentService)
      {
         this.m_componentService = componentService;
         RefreshStateInternal( serverState.Component );
      }

      /// <summary>
      /// componentService must be non-null, because it supplies the factory that picks the concrete
      /// type.
      /// </summary>
      internal static Component Create(ComponentServiceProxy.Comp serverState, Components componentService)
      {
         Component.IFactory factory = componentService.ComponentFactory;
         return factory.Create( new ServerState(serverState), componentService );
      }

      /// <summary>
      /// Wraps the current record again through the factory. Children, component definitions and
      /// UsageCount are not carried over.
      /// </summary>
      internal Component Clone()
      {
         return Create( this.m_serverState, this.m_componentService );
      }

      private      void        RefreshStateInternal( ComponentServiceProxy.Comp serverState)
      {
          m_serverState = serverState;
      }
      /// <summary>
      /// Lets a derived class take over another wrapper's record. Children, definitions and usage
      /// count on this wrapper are left as they are.
      /// </summary>
      protected    void      RefreshStateInternal( Component refreshedComponent )
      {
         RefreshStateInternal( refreshedComponent.m_serverState );
      }

      /// <summary>
      /// Equality rests only on the Id; two objects of the same runtime type with equal Ids are
      /// equal whatever their other fields.
      /// </summary>
      public override bool Equals( object obj )
      {
         if ((obj == null) || (obj.GetType() != this.GetType()))
            return false;
         return (((Component)obj).Id == this.Id);
      }

      /// <summary>
      /// Hashes the same Id that Equals compares, so the two agree when Components are used as
      /// dictionary keys.
      /// </summary>
      public override int  GetHashCode()            { return this.Id.GetHashCode(); }

      /// <summary>
      /// Returns Name, which can be null if the record has none.
      /// </summary>
      public override string ToString()             { return this.Name; }
        
      private      Components                              m_componentService;
      private Connectivity.Proxies.Component.ComponentServiceProxy.Comp m_serverState;
      private      double                                   m_usageCount;
      private      Dictionary< Component, bool >	         m_childComps = new Dictionary< Component, bool >();
      private		SortedList                               m_componentDefinitions = new SortedList( new ComponentDefintionComparer() );
   };// class Component

   /// <summary>
   /// Follows the same ServerState, factory, Clone and refresh pattern as Component, using a
   /// CompInst record.
   /// </summary>
   public  class ComponentInstance
   {
      public   interface IFactory
      {
         ComponentInstance Create(ServerState serverState, Components componentService );
      };// ComponentInstance.IFactory

      protected internal ComponentInstance(ServerState serverState, Components componentService)
      {
         this.m_componentService = componentService;
         RefreshStateInternal( serverState.ComponentInstance );
      }

      internal static  ComponentInstance Create(ComponentServiceProxy.CompInst serverState, Components componentService)
      {
         ComponentInstance.IFactory factory = componentService.ComponentInstanceFactory;
         return factory.Create( new ServerState(serverState), componentService );
      }

      internal ComponentInstance Clone()
      {
         return Create( this.m_serverState, this.m_componentService );
      }

      private      void        RefreshStateInternal( ComponentServiceProxy.CompInst serverState)
      {
          m_serverState = serverState;
      }
      protected    void        RefreshStateInternal( ComponentInstance refreshedComponent )
      {
         RefreshStateInternal( refreshedComponent.m_serverState );
      }

      public override bool Equals( object obj )
      {
         if ((obj == null) || (obj.GetType() != this.GetType()))
            return false;
         // Id is CompInstId, and GetHashCode hashes CompInstId directly, so equality and hashing
         // agree.
         return (((ComponentInstance)obj).Id == this.Id);
      }

      public override int  GetHashCode()   { return m_serverState.CompInstId.GetHashCode(); }

      public override string ToString()    { return Id.ToString(); }
        
      public      long     Id                              { get { return m_serverState.CompInstId;    } }
      public      long     ParentComponentId               { get { return m_serverState.ParCompId;     } }
      public      long     ParentComponentDefinitionId     { get { return m_serverState.ParEquivCompId;} }
      public      long     ChildComponentId                { get { return m_serverState.CldCompId;     } }
      public      double   Usage                           { get { return m_serverState.Usage;         } }
        
                  
      private     Components                                        m_componentService;
      private ComponentServiceProxy.CompInst   m_serverState;
   };// class ComponentInstance

   /// <summary>
   /// Exposes no accessors for its CompBOM record; only construction, Clone and refresh touch it,
   /// all through the same factory pattern as Component.
   /// </summary>
   public  class ComponentBOM
   {
      public   interface IFactory
      {
         ComponentBOM Create(ServerState serverState, Components componentService );
      };

      protected internal ComponentBOM(ServerState serverState, Components componentService)
      {
         this.m_componentService = componentService;
         RefreshStateInternal( serverState.ComponentBOM );
      }

      internal static  ComponentBOM Create(ComponentServiceProxy.CompBOM serverState, Components componentService)
      {
         ComponentBOM.IFactory factory = componentService.ComponentBOMFactory;
         return factory.Create( new ServerState(serverState), componentService );
      }

      internal ComponentBOM Clone()
      {
         return Create( this.m_serverState, this.m_componentService );
      }

      private      void        RefreshStateInternal( ComponentServiceProxy.CompBOM serverState)
      {
          m_serverState = serverState;
      }
      protected    void      RefreshStateInternal( ComponentBOM refreshedComponent )
      {
         RefreshStateInternal( refreshedComponent.m_serverState );
      }
        
      private     Components                                 m_componentService;
      private ComponentServiceProxy.CompBOM   m_serverState;
   };

   /// <summary>
   /// Each interface is implemented explicitly. Each accessor returns this same object viewed
   /// through one interface, so a single instance serves all three factories.
   /// </summary>
   public class Factory : Component.IFactory, ComponentInstance.IFactory, ComponentBOM.IFactory
   {
      Component Component.IFactory.Create(ServerState serverState, Components componentService )
      {
         return new Component( serverState, componentService );
      }
      public Component.IFactory ComponentFactory
      {
         get { return this; }
      }

      ComponentInstance ComponentInstance.IFactory.Create(ServerState serverState, Components componentService )
      {
         return new ComponentInstance( serverState, componentService );
      }
      public ComponentInstance.IFactory ComponentInstanceFactory
      {
         get { return this; }
      }

       ComponentBOM ComponentBOM.IFactory.Create(ServerState serverState, Components componentService)
      {
         return new ComponentBOM(serverState, componentService);
      }
       public ComponentBOM.IFactory ComponentBOMFactory
      {
         get { return this; }
      }
   };

   /// <summary>
   /// Service which can be used to connect to the Connectivity Component service and retrieve or save information
   /// </summary>
   public sealed class Service
   {
      /// <summary>
      /// Built once by the constructor from the given factory and security context. Being a public
      /// field, it can be replaced by callers.
      /// </summary>
      public Components ComponentServices;
      

      /// <summary>
      /// Initializes a new instance of the <see cref="Connectivity.Services.Component.Service"/> class.
      /// </summary>
      /// <param name="factory">Factory object to create component objects</param>
      /// <param name="securityContext">Security context used for authentication</param>
      public Service(Factory factory, Utils.SecurityContext securityContext)
		{
          ComponentServices = new Components(factory, securityContext);
		}

      /// <summary>
      /// Uses a default Factory, so Components, ComponentInstances and ComponentBOMs are created as
      /// the base types.
      /// </summary>
      public Service(Utils.SecurityContext securityContext)
          : this(new Factory(), securityContext)
      {
      }

      /// <summary>
      /// Write-only; the handler is passed straight to ComponentServices.
      /// </summary>
      public EventHandler BeginCall { set { ComponentServices.BeginCall = value; } }
   };// class Service
};// namespace Connectivity.Services.Component
