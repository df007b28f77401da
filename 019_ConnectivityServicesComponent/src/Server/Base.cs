/*
 * Holds the security context and factory for derived classes, plus a BeginCall handler that is
 * never null: the setter swaps null for a private no-op handler, so callers can invoke it without
 * checking.
 */
using System;
using Utils = Connectivity.Proxies.Utils;

namespace Connectivity.Services.Component.Server
{
	public class Base
	{
      protected Factory          m_factory;
		protected Utils.SecurityContext  SecurityContext;

      internal Base(Utils.SecurityContext securityContext)
		{
         SecurityContext = securityContext;
         BeginCall = null;
		}

      /// <summary>
      /// m_factory stays null when only the single-argument constructor runs.
      /// </summary>
      internal Base(Factory factory, Utils.SecurityContext securityContext)
         : this(securityContext)
      {
         this.m_factory = factory;
      }		

      private      EventHandler      m_BeginCall;
		internal     EventHandler      BeginCall 
		{ 
         get { return m_BeginCall; } 
         set
         {
            if( value != null )
               m_BeginCall = value;
            else
               m_BeginCall = new EventHandler( this.DoNothingBeginCall );
         }
		}
      private void DoNothingBeginCall( object sender, EventArgs e ){}

      internal     Factory           Factory
      {
         get { return m_factory;}
      }		
	}
}
