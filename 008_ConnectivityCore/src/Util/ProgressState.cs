using System;

namespace Connectivity.Core.Util
    {
    /// <summary>
    /// ProgressState extends <see cref="Progress"/> with behavior
    /// for tracking progress and notifying registered
    /// <see cref="OnProgressDelegate"/> callbacks during a long running call
    /// through Total and Notify properties.
    /// </summary>
    /// <example>
    /// <code>
    /// // require a long-running call to the core, notifying callbacks during
    /// // client provides OnProgressDelegate:
    ///
    ///     void HandleProgress( Progress progress )
    ///         {
    ///         // callback behavior
    ///         }
    ///
    /// // core provides long running call:
    ///
    ///     // our call's implementation obtaining the client supplied OnProgressDelegate:
    ///     public void SomeLongRunningCall( OnProgressDelegate callback )
    ///         {
    ///         ProgressState state = new ProgressState( callback ) ;
    ///         state.Total = someCount;
    ///         state.Notify(); // initial notification
    ///
    ///         for ( int n = 0; n &lt; someCount; ++n )
    ///             {
    ///             // some long action
    ///
    ///             // move progress and notify client
    ///             state.IncrementAndNotify() ;
    ///             }
    ///         }
    /// </code>
    /// </example>
    public class ProgressState : Progress
        {
        /// <summary>
        /// Create a ProgressState object
        /// </summary>
        /// <param name="callback">
        /// A reference to an <see cref="OnProgressDelegate"/> callback on the caller
        /// that is to be notified of progress.
        /// </param>
        public ProgressState( OnProgressDelegate callback )
            {
            this.onprogress = callback;
            }

        /// <summary>
        /// Set/reset the total number of ticks for this state.
        /// </summary>
        public int Total
            {
            get
                {
                return total;
                }
            set
                {
                total = value;
                }
            }

        /// <summary>
        /// Get the current tick count for this state.
        /// </summary>
        /// <remarks>
        /// Use <see cref="Increment"/> to update the tick count.
        /// </remarks>
        public int Current
            {
            get
                {
                return current;
                }
            }

        /// <summary>
        /// Increment the current tick count by one.
        /// </summary>
        /// <remarks>
        /// The current tick count will not increment past total.
        /// </remarks>
        public void Increment()
            {
            // Current is capped at Total. If Total is lowered below Current, Current is left above
            // it until a reset.
            if ( current < total )
                ++current;
            }

        /// <summary>
        /// Perform a notification through a callback.
        /// </summary>
        /// <remarks>
        /// If the callback is not null, it is notified with the current state.
        /// </remarks>
        public void Notify()
            {
            // A null callback is allowed and turns notification into a no-op.
            if ( onprogress != null )
                onprogress( this );
            }

        /// <summary>
        /// Convenience method to increment the tick count and
        /// notify the callback in one operation.
        /// </summary>
        public void IncrementAndNotify()
            {
            // The callback is notified even when the count is already at Total, so it can run
            // again with the same value.
            Increment();
            Notify();
            }

        private OnProgressDelegate onprogress = null;
        private int total = 0;
        private int current = 0;
        }
    }
