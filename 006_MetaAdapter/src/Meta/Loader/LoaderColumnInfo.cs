/*
 * Holds the loader's copy of one column's name, nullability, type pair and computed or
 * auto-increment settings, either set by init or copied from a TableColumn.
 */
using Meta.Interfaces;

namespace Meta.Loader;

public record LoaderColumnInfo {
    public LoaderColumnInfo() {
    }

    public LoaderColumnInfo(Model.TableColumn column) {
        Name = column.Name!;
        // Anything but true becomes false here.
        NotNull = column.NotNull == true;
        // The ! only silences nullable warnings; a null DataType or EventualFinalType is passed on
        // as is.
        DataType = new SimpleDataType(
            column.DataType!,
            column.EventualFinalType!
        );
        IsComputed = column.IsComputed;
        Incrementing = column.Incrementing;
        IncrementingIncrement = column.IncrementingIncrement;
    }

    public string Name {
        get;
        init;
    }

    public bool NotNull {
        get;
        init;
    }

    public SimpleDataType DataType {
        get;
        init;
    }

    public bool IsComputed {
        get;
        init;
    }

    public bool Incrementing {
        get;
        init;
    }

    public long IncrementingIncrement {
        get;
        init;
    }
}
