using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System;
using System.ComponentModel.DataAnnotations;

namespace CynoDor.Project.Contracts.Entities;

// AccessLogging
[System.CodeDom.Compiler.GeneratedCode("EF.Reverse.POCO.Generator", "2.37.4.0")]
public class AccessLogging: INotifyPropertyChanged
{
    public event PropertyChangedEventHandler PropertyChanged;

    private System.Guid _id = System.Guid.NewGuid();    // Id
    public System.Guid Id // Id
    {
        get
        {
            return _id;
        }
        set
        {
            if (_id == value) return;
            _id = value;
            OnPropertyChanged(ArgsOfProducts.Id);
        }
    }

    private string _category;    // Category
    public string Category // Category
    {
        get
        {
            return _category;
        }
        set
        {
            if (string.Equals(_category, value, System.StringComparison.Ordinal)) return;
            _category = value;
            OnPropertyChanged(ArgsOfProducts.Category);
        }
    }

    private string _class;    // Class
    public string Class // Class
    {
        get
        {
            return _class;
        }
        set
        {
            if (string.Equals(_class, value, System.StringComparison.Ordinal)) return;
            _class = value;
            OnPropertyChanged(ArgsOfProducts.Class);
        }
    }

    private string _item;    // Item
    public string Item // Item
    {
        get
        {
            return _item;
        }
        set
        {
            if (string.Equals(_item, value, System.StringComparison.Ordinal)) return;
            _item = value;
            OnPropertyChanged(ArgsOfProducts.Item);
        }
    }

    private string _username;    // Username
    public string Username // Username
    {
        get
        {
            return _username;
        }
        set
        {
            if (string.Equals(_username, value, System.StringComparison.Ordinal)) return;
            _username = value;
            OnPropertyChanged(ArgsOfProducts.Username);
        }
    }

    private System.Nullable<System.DateTime> _date = new System.Nullable<System.DateTime>(System.DateTime.Now);    // Date
    public System.Nullable<System.DateTime> Date // Date
    {
        get
        {
            return _date;
        }
        set
        {
            if (System.Nullable.Equals(Date, value)) return;
            _date = value;
            OnPropertyChanged(ArgsOfProducts.Date);
        }
    }

    public AccessLogging()
    {
    }

    [GeneratedCode("PropertyChanged.Fody", "4.0.0.0")]
    [DebuggerNonUserCode]
    protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
    {
        PropertyChanged?.Invoke(this, eventArgs);
    }
}
