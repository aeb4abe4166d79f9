#!/usr/bin/env python3
"""Stand-in for the Windows event log service's writing side: turns an XML file of Event elements
into one .evtx file, in order, so that the event-log reader in stubs/ (libevtx) has logs to read on
this machine. Standard library only.

    python3 evtx_writer.py events.xml out.evtx

The records hold plain binary XML without templates, every value as text, which libevtx renders
back to the same XML.
"""
import struct
import sys
import time
import xml.etree.ElementTree as ET
import zlib

CHUNK_SIZE = 65536
RECORDS_START = 512
# FILETIME counts 100 ns ticks from 1601-01-01; Unix time counts seconds from 1970-01-01.
FILETIME_1970 = 116444736000000000


def split_tag(tag):
    """Splits ElementTree's '{namespace}name' into its namespace and local name."""
    if tag.startswith('{'):
        namespace, name = tag[1:].split('}', 1)
        return namespace, name
    return '', tag


def utf16(text):
    return text.encode('utf-16-le')


def name_hash(name):
    value = 0
    for char in name:
        value = (value * 65599 + ord(char)) & 0xFFFFFFFF
    return value & 0xFFFF


def inline_name(name, offset):
    """The name offset field with the name stored right behind it; offset is the field's own
    place in the chunk."""
    return (struct.pack('<I', offset + 4) + struct.pack('<IHH', 0, name_hash(name), len(name))
            + utf16(name) + b'\0\0')


def value_text(text):
    return b'\x05\x01' + struct.pack('<H', len(text)) + utf16(text)


def element(node, parent_namespace, offset):
    """Binary XML of one element and its content, starting at offset in the chunk."""
    namespace, name = split_tag(node.tag)
    attributes = [(split_tag(key)[1], value) for key, value in node.attrib.items()]
    if namespace != parent_namespace:
        # libevtx writes no xmlns of its own: the namespace is an attribute the file holds.
        attributes.insert(0, ('xmlns', namespace))
    # Token, dependency id and data size come before the name.
    body_offset = offset + 1 + 2 + 4
    body = inline_name(name, body_offset)
    if attributes:
        attribute_offset = body_offset + len(body) + 4
        attribute_list = b''
        for index, (key, value) in enumerate(attributes):
            token = b'\x46' if index < len(attributes) - 1 else b'\x06'
            attribute = token + inline_name(key, attribute_offset + 1) + value_text(value)
            attribute_list += attribute
            attribute_offset += len(attribute)
        body += struct.pack('<I', len(attribute_list)) + attribute_list
    children = list(node)
    if children:
        body += b'\x02'
        for child in children:
            body += element(child, namespace, body_offset + len(body))
        body += b'\x04'
    elif node.text:
        body += b'\x02' + value_text(node.text) + b'\x04'
    else:
        body += b'\x03'
    token = b'\x41' if attributes else b'\x01'
    return token + b'\xff\xff' + struct.pack('<I', len(body)) + body


def record(event, record_id, offset):
    """One event record placed at offset in its chunk."""
    xml = b'\x0f\x01\x01\x00' + element(event, '', offset + 24 + 4) + b'\x00'
    size = 24 + len(xml) + 4
    written = FILETIME_1970 + int(time.time() * 10000000)
    return (b'**\0\0' + struct.pack('<IQQ', size, record_id, written) + xml
            + struct.pack('<I', size))


def chunk(records, first_id, last_record_offset):
    """A chunk of records that were laid out from offset 512 on."""
    data = b''.join(records)
    header = bytearray(RECORDS_START)
    last_id = first_id + len(records) - 1
    header[0:8] = b'ElfChnk\0'
    struct.pack_into('<QQQQIII', header, 8, first_id, last_id, first_id, last_id, 128,
                     last_record_offset, RECORDS_START + len(data))
    struct.pack_into('<I', header, 52, zlib.crc32(data))
    struct.pack_into('<I', header, 124, zlib.crc32(bytes(header[0:120]) + bytes(header[128:512])))
    return bytes(header) + data + bytes(CHUNK_SIZE - RECORDS_START - len(data))


def write_evtx(events, path):
    chunks = []
    records = []
    offset = RECORDS_START
    last_record_offset = 0
    first_id = record_id = 1
    for event in events:
        data = record(event, record_id, offset)
        if offset + len(data) > CHUNK_SIZE:
            if not records:
                raise ValueError('event %d does not fit in a chunk' % record_id)
            chunks.append(chunk(records, first_id, last_record_offset))
            records, offset, first_id = [], RECORDS_START, record_id
            data = record(event, record_id, offset)
        records.append(data)
        last_record_offset = offset
        offset += len(data)
        record_id += 1
    if records:
        chunks.append(chunk(records, first_id, last_record_offset))
    header = bytearray(4096)
    header[0:8] = b'ElfFile\0'
    struct.pack_into('<QQQIHHHH', header, 8, 0, max(len(chunks) - 1, 0), record_id, 128, 1, 3,
                     4096, len(chunks))
    struct.pack_into('<I', header, 124, zlib.crc32(bytes(header[0:120])))
    with open(path, 'wb') as out:
        out.write(bytes(header))
        for data in chunks:
            out.write(data)


if __name__ == '__main__':
    if len(sys.argv) != 3:
        sys.exit('usage: evtx_writer.py events.xml out.evtx')
    root = ET.parse(sys.argv[1]).getroot()
    write_evtx([node for node in root if split_tag(node.tag)[1] == 'Event'], sys.argv[2])
