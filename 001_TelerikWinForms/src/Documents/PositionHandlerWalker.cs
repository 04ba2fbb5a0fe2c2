using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
    /// <summary>
    /// Class that helps the caller to navigate through the document positions (<see cref="DocumentPosition"/>): <see cref="WordPositionHandler"/>, <see cref="CharacterPositionHandler"/>
    /// </summary>
    internal class PositionHandlerWalker
    {
        #region Fields

        private PositionHandler currentPositionHandler;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="PositionHandlerWalker"/> class.
        /// </summary>
        /// <param name="walker">The walker.</param>
        public PositionHandlerWalker(PositionHandlerWalker walker)
        {
            // Clones the other walker's handler so moving this walker never shifts the copied
            // walker's position.
            this.currentPositionHandler = walker.currentPositionHandler.Clone();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PositionHandlerWalker"/> class.
        /// </summary>
        /// <param name="box">The box.</param>
        public PositionHandlerWalker(LayoutBox box)
        {
            // Takes the box's own handler without cloning; the walker moves it in place from here
            // on.
            this.currentPositionHandler = box.GetPositionHandler();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="PositionHandlerWalker"/> class.
        /// </summary>
        /// <param name="positionHandler">The position handler.</param>
        public PositionHandlerWalker(PositionHandler positionHandler)
        {
            // Clones so walking does not move the handler the caller passed in.
            this.currentPositionHandler = positionHandler.Clone();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets a value indicating whether this instance can move up.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance can move up; otherwise, <c>false</c>.
        /// </value>
        public bool CanMoveUp
        {
            get
            {
                if (this.currentPositionHandler != null)
                {
                    // A null handler counts as unable to move up, so a walker cleared by Clear or
                    // by climbing past the root reports false.
                    return this.currentPositionHandler.GetParentHandler() != null;
                }
                return false;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance can move down.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance can move down; otherwise, <c>false</c>.
        /// </value>
        public bool CanMoveDown
        {
            get
            {
                if (this.currentPositionHandler != null)
                {
                    // Only container handlers have children; a leaf such as a span handler ends
                    // every downward walk.
                    return this.currentPositionHandler is ContainerPositionHandler;
                }
                return false;
            }
        }

        /// <summary>
        /// Gets the current handler.
        /// </summary>
        /// <value>The current handler.</value>
        public PositionHandler CurrentHandler
        {
            get
            {
                return this.currentPositionHandler;
            }
            set
            {
                this.currentPositionHandler = value;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Clears this instance.
        /// </summary>
        public void Clear()
        {
            this.currentPositionHandler = null;
        }

        /// <summary>
        /// Moves the up.
        /// </summary>
        public void MoveUp()
        {
            if (this.currentPositionHandler != null)
            {
                // Past the root this becomes null, and later moves then do nothing until
                // CurrentHandler is set again.
                this.currentPositionHandler = this.currentPositionHandler.GetParentHandler();
            }
        }

        /// <summary>
        /// Moves to first leaf position handler.
        /// </summary>
        public void MoveToFirstLeafPositionHandler()
        {
            // int.MaxValue stands for no depth limit; the loop stops at the first leaf or at a
            // container with no child.
            this.MoveDown(int.MaxValue, true);
        }

        /// <summary>
        /// Moves to last leaf position handler.
        /// </summary>
        public void MoveToLastLeafPositionHandler()
        {
            this.MoveDown(int.MaxValue, false);
        }

        /// <summary>
        /// Quickly moves the bellow for the specified levels.
        /// </summary>
        /// <param name="levels">The levels.</param>
        public void MoveDownFirst(int levels)
        {
            this.MoveDown(levels, true);
        }

        /// <summary>
        /// Quickly moves the bellow for the specified levels.
        /// </summary>
        /// <param name="levels">The levels.</param>
        public void MoveDownLast(int levels)
        {
            this.MoveDown(levels, false);
        }

        private void MoveDown(int levels, bool first)
        {
            // Each pass spends one level, so MoveDownFirst(2) descends at most two containers even
            // when deeper ones exist.
            while (levels > 0 && this.currentPositionHandler is ContainerPositionHandler)
            {
                levels--;
                ContainerPositionHandler containerPositionHandler = this.currentPositionHandler as ContainerPositionHandler;
                PositionHandler newPositionHandler = containerPositionHandler.GetChildPositionHandler(first);

                if (newPositionHandler == null)
                {
                    // A container with no child keeps the walker on that container instead of
                    // setting it to null.
                    return;
                }
                this.currentPositionHandler = newPositionHandler;
            }
        }

        /// <summary>
        /// Moves up until the condition is true.
        /// </summary>
        /// <param name="condition">The condition.</param>
        public void MoveUpUntil(Func<PositionHandler, bool> condition)
        {
            // Stops on the first handler the condition accepts, the current one included; if none
            // matches, the walker ends at null.
            while (this.currentPositionHandler != null && !condition(this.currentPositionHandler))
            {
                this.MoveUp();
            }
        }

        #endregion
    }
}
