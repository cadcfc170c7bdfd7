namespace Bentley.RalmeNo.Graphics
    {
    /// <summary>
    /// An interface to a sprite
    /// </summary>
    public interface ISprite
        {
        /// <summary>
        /// Gets the hot spot of the sprite.
        /// </summary>
        System.Drawing.Point HotSpot { get; }

        /// <summary>
        /// Gets the size of the sprite.
        /// </summary>
        System.Drawing.Size Size { get; }
        }
    }
